#!/usr/bin/env bash
# Builds and starts the program; without a display it runs under xvfb-run.
set -e
cd "$(dirname "$0")"
bash .ci/setup
dotnet build src
run=; [ -n "$DISPLAY" ] || run="xvfb-run -a"
$run mono src/bin/Debug/net48/Statisticheperfatturazione.exe

#!/usr/bin/env bash
# Builds the program and the SQL Server stand-in, starts the stand-in with the sample data (or the
# seed script given as the first argument) and the program against it, and stops the stand-in
# when the program ends. Without a display the program runs under xvfb-run.
set -e
cd "$(dirname "$0")"
bash .ci/setup
dotnet build src
dotnet build stubs
log=/tmp/sqlserver-standin.log
: > $log
mono stubs/bin/Debug/net48/SqlServerStandIn.exe "${1:-stubs/seed.sql}" > $log &
trap 'kill $!' EXIT
until grep -q listening $log; do sleep 0.2; done
run=; [ -n "$DISPLAY" ] || run="xvfb-run -a"
$run mono src/bin/Debug/net48/Statisticheperfatturazione.exe

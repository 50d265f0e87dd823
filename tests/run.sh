#!/usr/bin/env bash
# Builds everything, starts the SQL Server stand-in on a fresh data folder and runs the tests
# under Xvfb.
set -eu
cd "$(dirname "$0")/.."
dotnet build XL2OPTVAT.slnx -v q -nologo
dane=$(mktemp -d)
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll --dane "$dane" > "$dane/serwer.log" 2>&1 &
serwer=$!
trap 'kill $serwer; rm -rf "$dane"' EXIT
for i in $(seq 150); do (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
cd tests/bin/Debug/net48
status=0
MONO_IOMAP=all xvfb-run -a nunit-console -nologo Testy.dll || status=$?
set -- $(grep -o 'total="[0-9]*" errors="[0-9]*" failures="[0-9]*"' TestResult.xml | tr -dc '0-9 ')
echo "$(($1 - $2 - $3)) passed, $(($2 + $3)) failed"
exit $status

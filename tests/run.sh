#!/usr/bin/env bash
# Builds the program and the SQL Server stand-in, starts two stand-ins on fresh data folders
# (14330, and 14331 answering version 9), runs the tests under Xvfb, then ends the stand-ins.
set -eu
cd "$(dirname "$0")/.."
work=$(mktemp -d)
dotnet build stubs/SqlServer -o "$work/server" -v q -nologo
server() { dotnet "$work/server/SqlServer.dll" --password Secret1 "$@" >"$work/server-$2.log" 2>&1 & }
server --port 14330 --data "$work/data" --create HR=stubs/SqlServer/hr.sql --create HRSEND=stubs/SqlServer/hr.sql \
  --create TA --create SETUP --create REINDEX --create SAVED --create SEND
s1=$!
server --port 14331 --data "$work/old" --version 9.00.5000.00 --create TA
s2=$!
trap 'kill $s1 $s2 2>/dev/null; rm -rf "$work"' EXIT
for port in 14330 14331; do
  for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
done
export MONO_REGISTRY_PATH="$work/registry"
xvfb-run -a dotnet test tests/ConnectionString.Tests "$@"

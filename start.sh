#!/bin/sh
# Builds DirMon Service and starts it under mono-service, with run/ as its working folder.
# Stop it with: kill $(cat run/DirMon.lock). Its event log entries are in run/eventlog/Application/.
set -e
cd "$(dirname "$0")"
dotnet build src
dir='run/C:/Program Files/SelvaTec/DirMon'
mkdir -p "$dir"
ln -sf "$PWD/stubs/DirMon.exe" "$dir/DirMon.exe"
ln -sf "$PWD/stubs/DirMon.exe" 'run/C:\Program Files\SelvaTec\DirMon\DirMon.exe'
export MONO_EVENTLOG_TYPE=local:$PWD/run/eventlog PATH=$PWD/stubs:$PATH
mono-service -l:$PWD/run/DirMon.lock -d:$PWD/run $PWD/src/bin/Debug/net48/Dirmon.exe

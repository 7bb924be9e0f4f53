#!/bin/bash
# Starts one tool here with its stand-ins:  ./start.sh client|primary|firm|secondary
# Builds what is missing, starts the API stand-in on 127.0.0.1:5080 (the address in App.config) unless it
# runs already, points the stand-ins' storage, USERPROFILE and TEMP at /tmp/transfertool, puts the
# stand-ins of launched programs (stubs/bin) on PATH, and runs the tool on $DISPLAY or under xvfb-run.
set -e
cd "$(dirname "$0")"
tool=${1:-client}
root=/tmp/transfertool
export TRANSFERTOOL_STORAGE=${TRANSFERTOOL_STORAGE:-$root/storage}
export USERPROFILE=${USERPROFILE:-$root/home} TEMP=${TEMP:-$root/temp} MONO_IOMAP=all
export PATH="$PWD/stubs/bin:$PATH"
mkdir -p "$TRANSFERTOOL_STORAGE" "$USERPROFILE" "$TEMP"
[ -f stubs/bin/taskmgr.exe ] && [ -f stubs/ApiServer/bin/Debug/net48/ApiServer.exe ] || dotnet build -v q tests/TransferTool.Tests.vbproj
if ! (exec 3<>/dev/tcp/127.0.0.1/5080) 2>/dev/null; then
    nohup mono stubs/ApiServer/bin/Debug/net48/ApiServer.exe 5080 > "$TRANSFERTOOL_STORAGE/apiserver.log" 2>&1 &
    sleep 1
fi
cd src/bin/Debug/net48
# Save in a setup form restarts the tool as a new process: wait for it too before the X server goes.
run="mono TransferTool.exe $tool; while pgrep -f '^[^ ]*mono [^ ]*TransferTool.exe $tool' > /dev/null; do sleep 1; done"
if [ -n "$DISPLAY" ]; then bash -c "$run"; else xvfb-run -a bash -c "$run"; fi

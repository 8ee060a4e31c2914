#!/usr/bin/env bash
# Starts Back end on this machine: builds, lays the run folder run/, starts the CRM stand-in (stubs/crm)
# and the service under mono-service. Stop: bash start.sh stop (ending mono-service's pid runs OnStop).
# bash start.sh lay DIR lays a run folder only (the tests use it).
set -e
cd "$(dirname "$0")"
run=$PWD/run port=${CRM_PORT:-8765}

lay() {
    mkdir -p "$1"/c:/cntr_dir "$1"/c:/gb_serv "$1"/c:/gainbook/GainBook/{Export,Processed,Import/gb_ord}
    ln -sfn c: "$1/C:"
    install stubs/gb_serv/bin/Debug/net48/gb_SERV.exe "$1"/c:/gb_serv/gb_SERV.EXE
    cp stubs/gb_serv/gb_data.txt "$1"/c:/gb_serv/
    # MONO_IOMAP maps a path's backslashes only where a file is opened; Process.Start, File.Exists,
    # File.Delete and Directory.GetFiles take the path as written. So those names stand in the run
    # folder as written, linked with the folders that opening a file maps to.
    ln -sfn c:/gb_serv/gb_SERV.EXE "$1/c:\\gb_serv\\gb_SERV.EXE"
    ln -sfn c:/gainbook/GainBook/Processed "$1/c:\\gainbook\\GainBook\\Processed\\"
    for file in cntr_dir/gb_succ.txt gainbook/GainBook/Export/gb_{pty,pro,bch}.txt gainbook/GainBook/Import/gb_ord/gb_ord.txt; do
        ln -sfn "$(realpath "$1")/c:\\${file//\//\\}" "$1/c:/$file"
    done
}

case $1 in
    stop) kill "$(cat "$run/service.lock")" "$(cat "$run/crm/crm.pid")"; exit ;;
    lay) lay "$2"; exit ;;
esac
for project in src stubs/crm stubs/gb_serv; do dotnet build -nologo -v q "$project"; done
mkdir -p "$run/crm"
lay "$run"
cp src/gb_service.txt "$run"/c:/cntr_dir/
(cd "$run/crm" && { mono "$OLDPWD/stubs/crm/bin/Debug/net48/crm.exe" "$port" > crm.log 2>&1 & echo $! > crm.pid; })
MONO_IOMAP=all http_proxy=http://127.0.0.1:$port mono-service -d:"$run" -l:"$run/service.lock" "$PWD/src/bin/Debug/net48/WindowsService1.exe"
echo "started: log $run/C:/cntr_dir/gb_Logfile.txt"

#!/bin/bash
# Starts the program on this machine: builds it with the stand-in for the Access engine, creates
# the sample main DB in a fresh folder and opens frm_MM under Mono.
set -e
cd "$(dirname "$0")"
dotnet build AccessStandIn.vbproj -v q -nologo
dir=$(mktemp -d)
sqlite3 "$dir/Main-DB.sqlite" < MainDB.sql
out=bin/Debug/net48
sed -i "s|Data Source=[^;]*|Data Source=$dir/Main-DB.sqlite|" $out/UpdateHT20201001.exe.config
echo "Main-DB: $dir/Main-DB.sqlite"
PATH="$PWD:$PATH" MONO_REGISTRY_PATH="$dir/registry" mono $out/UpdateHT20201001.exe

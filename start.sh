#!/bin/sh
# Starts the program on this machine: makes the demo company when it is missing, builds, and opens FrmMaster
# (under Xvfb when there is no display). The demo company's folder is the first argument, by default ~/b1apl-demo.
set -e
cd "$(dirname "$0")"
DEMO="${1:-$HOME/b1apl-demo}"
mkdir -p "$DEMO"
[ -f "$DEMO/SBODEMO.sqlite" ] || cat stubs/SAPbobsCOM/company.sql stubs/SAPbobsCOM/demo.sql | sqlite3 "$DEMO/SBODEMO.sqlite"
dotnet build B1AutoPriceLists.sln -nologo -v q
export MONO_IOMAP=all
if [ -n "$DISPLAY" ]; then exec mono 001_B1AutoPriceLists/src/bin/Debug/net48/B1AutoPriceLists.exe; fi
exec xvfb-run -a mono 001_B1AutoPriceLists/src/bin/Debug/net48/B1AutoPriceLists.exe

#!/usr/bin/env bash
# Starts the program: the host (stubs/Host) plays Outlook and the engine and loads the module.
set -euo pipefail
cd "$(dirname "$0")"
. ./scripts/mono-env.sh
[ -f stubs/Host/bin/Debug/net48/Host.exe ] || dotnet build stubs/Host/Host.vbproj -v q -nologo
run_x mono stubs/Host/bin/Debug/net48/Host.exe "$@"

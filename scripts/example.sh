#!/usr/bin/env bash
# Starts the example program with the given arguments (e.g. "wizard 1"): installs what is missing,
# starts MariaDB with the schema and the example's data, builds, and runs it under Mono (under Xvfb
# when there is no display).
set -euo pipefail
cd "$(dirname "$0")/.."
scripts/install.sh
scripts/db.sh example/data.sql
dotnet build example/ZalleviaExample.vbproj -v q -nologo >/dev/null
export MONO_IOMAP=all
run=(mono example/bin/Debug/net48/ZalleviaExample.exe "$@")
if [ -z "${DISPLAY:-}" ]; then xvfb-run -a -s "-screen 0 1024x768x24" "${run[@]}"; else "${run[@]}"; fi

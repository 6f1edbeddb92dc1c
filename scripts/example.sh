#!/usr/bin/env bash
# Starts the example program with the given arguments (e.g. "wizard 1"): installs what is missing,
# starts MariaDB with the schema and the example's data, builds, and runs it under Mono (under Xvfb
# when there is no display).
set -euo pipefail
cd "$(dirname "$0")/.."
scripts/install.sh
scripts/db.sh example/data.sql
dotnet build example/ZalleviaExample.vbproj -v q -nologo >/dev/null
# Mono: backslash paths as they are, and ordinal text comparison (its own collation ignores some
# characters, so IndexOf would find them anywhere).
export MONO_IOMAP=all MONO_DISABLE_MANAGED_COLLATION=yes
run=(mono example/bin/Debug/net48/ZalleviaExample.exe "$@")
if [ -z "${DISPLAY:-}" ]; then xvfb-run -a -s "-screen 0 1024x768x24" "${run[@]}"; else "${run[@]}"; fi

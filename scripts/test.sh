#!/usr/bin/env bash
# Builds everything and runs the tests: installs what is missing, starts MariaDB, loads the schema,
# then runs the xunit tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
scripts/install.sh
scripts/db.sh
export MONO_IOMAP=all
xvfb-run -a dotnet test Zallevia.slnx "$@"

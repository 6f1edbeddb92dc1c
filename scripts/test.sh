#!/usr/bin/env bash
# Builds everything and runs the tests: installs what is missing, starts MariaDB, loads the schema,
# then runs the xunit tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
scripts/install.sh
scripts/db.sh
# Mono: backslash paths as they are, and ordinal text comparison (its own collation ignores some
# characters, so IndexOf would find them anywhere).
export MONO_IOMAP=all MONO_DISABLE_MANAGED_COLLATION=yes
xvfb-run -a dotnet test Zallevia.slnx "$@"

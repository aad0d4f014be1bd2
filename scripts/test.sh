#!/usr/bin/env bash
# Builds, starts the site on a fresh database with the sample data (scripts/start.sh) and runs the tests against it.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
FRESH=1 "$root/scripts/start.sh"
dotnet test "$root/tests" -nologo

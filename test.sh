#!/usr/bin/env bash
# Builds ZenbeLor and runs its tests (xunit, under Mono) with what they need around them.
set -euo pipefail
cd "$(dirname "$0")"
. stubs/entorno.sh
dotnet test tests/ZenbeLor.Tests.vbproj "$@"

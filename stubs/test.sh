#!/usr/bin/env bash
# Builds everything and runs all tests (under Mono, Spanish culture, windows on Xvfb).
set -euo pipefail
cd "$(dirname "$0")/.."
export LANG=es_ES.UTF-8 LC_ALL=es_ES.UTF-8
dotnet build GaldaRo.slnx
xvfb-run -a dotnet test GaldaRo.slnx --no-build

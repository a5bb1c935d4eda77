#!/usr/bin/env bash
# Builds everything and runs all tests (under Mono, Spanish culture, windows on Xvfb, the serial
# preload library of stubs/Serial loaded).
set -euo pipefail
cd "$(dirname "$0")/.."
export LANG=es_ES.UTF-8 LC_ALL=es_ES.UTF-8
dotnet build GaldaRo.slnx
LD_PRELOAD="$PWD/stubs/Serial/bin/libptyserial.so" xvfb-run -a dotnet test GaldaRo.slnx --no-build

#!/usr/bin/env bash
# Builds both parts and runs every test. Starts what the tests need on this machine and stops it
# at the end.
set -eu
cd "$(dirname "$0")"
export MONO_IOMAP=all
WORK=$(mktemp -d)
PIDS=()
stop() { for pid in "${PIDS[@]}"; do kill "$pid" 2>/dev/null || true; done; wait 2>/dev/null || true; rm -rf "$WORK"; }
trap stop EXIT

# The tests' application data folder (the timer file, updates) is a temporary one.
export XDG_CONFIG_HOME="$WORK/config"

dotnet build 001_DrateVan/example >/dev/null
dotnet build 002_ObnoDex/example >/dev/null
xvfb-run -a dotnet test 001_DrateVan/tests
xvfb-run -a dotnet test 002_ObnoDex/tests

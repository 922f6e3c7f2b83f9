#!/bin/sh
# Builds every part, starts the database side (database/start.sh) and runs the tests under Mono.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Backend.slnx
database/start.sh
dotnet test Backend.slnx --no-build

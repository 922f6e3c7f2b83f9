#!/bin/sh
# Builds every part and runs the tests under Mono.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Backend.slnx
dotnet test Backend.slnx --no-build

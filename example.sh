#!/usr/bin/env bash
# Builds, starts what the library needs (services.sh) and runs the example with the given arguments.
set -uo pipefail
cd "$(dirname "$0")"
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1 MONO_IOMAP=all
dotnet build example/Example.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
bash services.sh start || exit 1
exec mono example/bin/Debug/net48/Example.exe "$@"

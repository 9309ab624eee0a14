#!/usr/bin/env bash
# Builds every part and runs the tests under Mono. The tests create forms, so an X display is
# needed: on a machine without one run it as `xvfb-run -a bash tests/run-tests.sh`.
set -eu
cd "$(dirname "$0")/.."
dotnet build EnhancedWindowsBackup.slnx
# A registry store of the tests' own, holding what a Windows installation holds.
export MONO_IOMAP=all MONO_REGISTRY_PATH=$(mktemp -d)
bash stubs/windows-registry.sh
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.16.3/tools/nunit3-console.exe" tests/bin/Debug/net48/Tests.dll --noresult "$@"

#!/usr/bin/env bash
# Starts Enhanced Windows Backup under Mono the way its users start it (arguments such as /Q and
# /START are passed on). Build it first (see README). It needs a display with a window manager,
# write access to Mono's registry store and to /usr/share/DorvaDex, and reaches the maker's services
# through the services stand-in on 127.0.0.1:8731 (http_proxy) unless http_proxy is already set.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
bash "$here/stubs/windows-registry.sh"
cd "$here/ZenneNex/src/bin/Debug/net48"
# The single-instance check looks for processes named ZenneNex. Under Mono a process is named after
# the runtime's executable, so the runtime runs here under that name.
cp -u "$(readlink -f "$(command -v mono)")" ZenneNex
export MONO_IOMAP=all http_proxy=${http_proxy:-http://127.0.0.1:8731}
exec ./ZenneNex ZenneNex.exe "$@"

#!/usr/bin/env bash
# Stand-in for what a Windows installation holds in its registry: creates, in Mono's registry
# store, the keys that every Windows install has and that the program opens without creating them:
#   HKLM\SOFTWARE\Classes\CLSID                            (ActivationInit, RegStart)
#   HKLM\SOFTWARE\Microsoft\Windows NT\CurrentVersion      (ReadRegSPlevel), with a CSDVersion value
#   HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\Run     (launch at login, OptionsMod)
#   HKEY_USERS\S-1-5-21-a-b-c-1000                         (the account that GenSystemSerialNumber reads)
# The store is $MONO_REGISTRY_PATH when that is set, else /etc/mono/registry. Keys that exist are
# left as they are; the program's own keys (SOFTWARE\DorvaDex\...) are left for it to write.
set -eu
store=${MONO_REGISTRY_PATH:-/etc/mono/registry}
hklm=$store/LocalMachine/software
mkdir -p "$hklm/classes/clsid" "$hklm/microsoft/windows/currentversion/run" "$hklm/microsoft/windows nt/currentversion"
values="$hklm/microsoft/windows nt/currentversion/values.xml"
# Windows names its service pack here; this machine's kernel release stands in for it.
[ -f "$values" ] || printf '<values>\n<value name="CSDVersion"\ntype="string">%s</value>\n</values>\n' "$(uname -r)" > "$values"
# The machine's account domain is three numbers unique to the machine: taken from /etc/machine-id.
# Mono keeps a name's case only when the key is made as a folder, as here.
if ! ls "$store/Users" 2>/dev/null | grep -q '^S-1-5-21-'; then
  id=$(cat /etc/machine-id 2>/dev/null || hostname | md5sum)
  mkdir -p "$store/Users/S-1-5-21-$((16#${id:0:7}))-$((16#${id:8:7}))-$((16#${id:16:7}))-1000"
fi

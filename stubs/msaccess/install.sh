#!/bin/sh
# Registers the MSACCESS.EXE stand-in where an Access installation registers itself:
# HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\MSACCESS.EXE (default value = its path),
# in Mono's registry. Run after the build (needs write access to /etc/mono/registry).
exe="$(cd "$(dirname "$0")" && pwd)/bin/Debug/MSACCESS.exe"
key="/etc/mono/registry/LocalMachine/software/microsoft/windows/currentversion/app paths/msaccess.exe"
mkdir -p "$key"
printf '<values>\n<value name=""\ntype="string">%s</value>\n</values>\n' "$exe" > "$key/values.xml"
echo "MSACCESS.EXE -> $exe"

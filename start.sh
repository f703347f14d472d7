#!/bin/sh
# Starts PelmeLin Viewer under Mono. The program reads its settings and palettes from the folder that
# Mono's registry value HKCU\Volatile Environment\APPDATA names: that is a per-user copy of the shipped
# src/AppData, made on the first start (PELMELIN_DATA moves it), so the program never writes into
# tracked files. MONO_IOMAP maps the program's backslash paths; MONO_HELP_VIEWER is the stand-in help
# viewer in stubs/.
set -e
here=$(cd "$(dirname "$0")" && pwd)
data="${PELMELIN_DATA:-$HOME/.local/share/PelmeLin}"
if [ ! -d "$data/PelmeLin_Viewer" ]; then
    mkdir -p "$data"
    cp -r "$here/src/AppData/PelmeLin_Viewer" "$data/"
fi
reg="$HOME/.mono/registry/CurrentUser/volatile environment"
mkdir -p "$reg"
printf '<values>\n<value name="APPDATA" type="string">%s</value>\n</values>\n' "$data" > "$reg/values.xml"
dotnet build -nologo -v q "$here/src" >/dev/null
export MONO_IOMAP=all MONO_HELP_VIEWER="$here/stubs/help-viewer"
exec mono "$here/src/bin/Debug/net48/PelmeLin.exe" "$@"

#!/bin/sh
# Stand-in for what Windows sets up for each user: the "Local Settings" shell folder under
# HKCU\Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders, which Mono's registry
# lacks. SaveIt's GetTempName reads it for the user's temp folder (<folder>/temp).
# Usage, as the user who runs SaveIt: sh stubs/local-settings.sh [folder]
folder="${1:-$HOME/Local Settings}"
key="$HOME/.mono/registry/CurrentUser/software/microsoft/windows/currentversion/explorer/shell folders"
mkdir -p "$key" "$folder"
printf '<values>\n<value name="Local Settings"\ntype="string">%s</value>\n</values>\n' "$folder" > "$key/values.xml"

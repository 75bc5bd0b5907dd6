#!/bin/sh
# Stand-in for Intellect's installer: builds the stand-in programs (intellect.exe and
# IntellectEmulator.exe), copies them into FOLDER (default /opt/Intellect; its path may hold no
# spaces) and registers them in Mono's registry under
# HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall, as the installer does on Windows.
# Mono keeps that hive in /etc/mono/registry, so this runs as root.
#   install.sh [FOLDER]      install
#   install.sh --remove      undo: delete the folder and the registry entry
set -e
here=$(cd "$(dirname "$0")" && pwd)
key="/etc/mono/registry/LocalMachine/software/microsoft/windows/currentversion/uninstall/intellect 2.5.12 (stand-in)"

if [ "$1" = "--remove" ]; then
    folder=$(sed -n 's|.*>\(.*\)/uninstall.sh --remove<.*|\1|p' "$key/values.xml" 2>/dev/null)
    [ -n "$folder" ] && rm -rf "$folder"
    rm -rf "$key"
    exit 0
fi

folder=${1:-/opt/Intellect}
for program in Intellect IntellectEmulator; do
    dotnet build "$here/$program/$program.vbproj" -c Release -o "$folder" --nologo -v quiet
done
mkdir -p "$folder/Flash"
cp "$0" "$folder/uninstall.sh"
mkdir -p "$key"
cat > "$key/values.xml" <<XML
<values>
<value name="DisplayName" type="string">Intellect 2.5.12 (stand-in)</value>
<value name="UninstallString" type="string">$folder/uninstall.sh --remove</value>
</values>
XML
echo "Intellect stand-in installed in $folder"

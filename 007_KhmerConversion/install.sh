#!/bin/sh
# Builds the three converters that the add-in's button starts and puts them, with what they load
# (ZenbeLio.exe, OfficeStandIn.dll, System.Resources.Extensions and its dependencies, data/), into
# the folder the button starts them from: "<system drive>\Program Files\TALRITEC Software\Khmer
# Unicode Conversion", which under Mono (no drive, MONO_IOMAP=all) is the path below.
set -e
cd "$(dirname "$0")/.."
dest="/Program Files/TALRITEC Software/Khmer Unicode Conversion"
mkdir -p "$dest"
for project in 004_PowerPointAutomation/src/PowerPointAutomation.vbproj 005_WordAutomation/src/WordAutomation.vbproj 006_PublisherAutomation/src/PublisherAutomation.vbproj; do
    dotnet build "$project"
    cp -r "$(dirname "$project")/bin/Debug/net48/." "$dest/"
done

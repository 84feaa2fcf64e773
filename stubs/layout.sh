#!/bin/bash
# Lays out a run folder for the host stand-in: usage layout.sh PLUGIN_BUILD_FOLDER RUN_FOLDER.
# The plug-in builds its paths with "\" from its DLL's path. On this system such a path is one
# file name, so the run folder holds the real folder plugins/FSProgramm2/ (Seting.xml,
# Skins/Clean/) and, beside it, the literal names: a copy of the DLL (a link would be resolved)
# and links to the files that the plug-in opens, so that a save through a link lands in the
# real file.
set -e
build=$(cd "$1" && pwd)
mkdir -p "$2/plugins/FSProgramm2"
cd "$2"
cp -r "$build/Seting.xml" "$build/Skins" plugins/FSProgramm2/
cp "$build/Plugin.dll" 'plugins\FSProgramm2\Plugin.dll'
for file in plugins/FSProgramm2/Seting.xml plugins/FSProgramm2/Skins/Clean/*.png; do
    ln -sfn "$file" "${file//\//\\}"
done

#!/usr/bin/env bash
# Builds the ArcMap stand-in and the add-in, writes the add-in's install folder into Mono's registry
# (kept in .registry/ here) and starts the ArcMap stand-in with the add-in. Headless: xvfb-run -a ./run.sh
set -eu
cd "$(dirname "$0")"
root=$PWD
flock /tmp/build.lock dotnet build stubs/ArcMap/ArcMap.vbproj -nologo -v q -clp:ErrorsOnly
flock /tmp/build.lock dotnet build src/OBVOZOArcGISRiverCensus.vbproj -nologo -v q -clp:ErrorsOnly
export MONO_REGISTRY_PATH="$root/.registry" MONO_IOMAP=all PATH="$root/stubs/bin:$PATH"
mkdir -p "$MONO_REGISTRY_PATH"
exe=stubs/ArcMap/bin/Debug/net48/ArcMap.exe
mono "$exe" --set-install-dir "$root/src/"
exec mono "$exe" src/Config.esaddinx src/bin/Debug/net48/OBVOZOArcGISRiverCensus.dll

#!/usr/bin/env bash
# Builds GameLib, the game and both test projects, then runs every test under Mono inside Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
# No sound card here: ALSA plays the fights' sound effects into its null plugin (stubs/asound.conf).
export ALSA_CONFIG_PATH="$PWD/stubs/asound.conf"
dotnet build tests/GameLib.Tests/GameLib.Tests.csproj
dotnet build tests/RPG.Tests/RPG.Tests.vbproj
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
export RUNNER="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
xvfb-run -a bash -c '
  status=0
  for t in GameLib.Tests RPG.Tests; do
    (cd tests/$t/bin/Debug/net48 && mono "$RUNNER" $t.dll -noshadow -parallel none) || status=1
  done
  exit $status'

#!/usr/bin/env bash
# Builds every project of the tree, then runs every test project on Mono under X (Xvfb).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
work=$(mktemp -d)
trap 'rm -rf "$work"' EXIT
dotnet new sln --format sln -n all -o "$work" >/dev/null
git ls-files '*.csproj' '*.vbproj' | xargs dotnet sln "$work/all.sln" add >/dev/null
dotnet build "$work/all.sln" -c Release -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
status=0
for proj in $(git ls-files '*Tests*/*.csproj' '*Tests*/*.vbproj'); do
  name=$(basename "${proj%.*}")
  dll="$(dirname "$proj")/bin/${BUILD_SLOT:+$BUILD_SLOT/}Release/net48/$name.dll"
  echo "== $name"
  xvfb-run -a mono "$runner" "$dll" -parallel none -noshadow || status=1
done
exit $status

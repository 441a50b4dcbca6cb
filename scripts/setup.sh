#!/bin/bash
# Installs what the site needs on Debian, as root; safe to run again.
set -e
PKGS="mono-complete mono-fastcgi-server4 nginx-light libgdiplus fonts-dejavu-core"
if ! dpkg -s $PKGS >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $PKGS >/dev/null
fi
# Mono compiles Language="vb" pages with /usr/bin/vbnc, which Debian does not ship: Roslyn's vbc.exe
# from NuGet stands in for it.
VBC=$(ls -d ~/.nuget/packages/microsoft.net.compilers.toolset/4.14.0/tasks/net472/vbc.exe 2>/dev/null || true)
if [ -z "$VBC" ]; then
  TMP=$(mktemp -d)
  cat > "$TMP/Toolset.vbproj" <<'XML'
<Project Sdk="Microsoft.NET.Sdk">
  <PropertyGroup><TargetFramework>net48</TargetFramework></PropertyGroup>
  <ItemGroup><PackageReference Include="Microsoft.Net.Compilers.Toolset" Version="4.14.0" ExcludeAssets="all" /></ItemGroup>
</Project>
XML
  dotnet restore "$TMP/Toolset.vbproj" >/dev/null
  rm -rf "$TMP"
  VBC=$(ls -d ~/.nuget/packages/microsoft.net.compilers.toolset/4.14.0/tasks/net472/vbc.exe)
fi
printf '#!/bin/sh\nexec mono %s "$@"\n' "$VBC" > /usr/bin/vbnc
chmod +x /usr/bin/vbnc

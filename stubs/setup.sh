#!/bin/sh
# Lays out the stand-ins under ROOT (default /tmp/fundupdate) for the start and the tests:
#   ROOT/site     the update site and licence server (stubs/site, and each version's package
#                 ROOT/site/N/update.exe: a zip of stubs/packages/N plus the built dataupdater.exe)
#   ROOT/client   the Fundraiser client folder, ROOT/share/data the database on the server share,
#   ROOT/home     a HOME whose Mono registry holds what Fundraiser's own setup would write, and
#                 whose fontconfig gives the forms' Microsoft Sans Serif as the metric-compatible
#                 Liberation Sans (fonts-liberation), so they keep their designer sizes,
#   ROOT/fundupdate  Mono's runtime under the program's name: Mono names another process after its
#                 binary, and the program looks for a second copy of itself by that name.
# The site is laid anew each time; the install only when it is missing, so it keeps its state.
# Usage: stubs/setup.sh ROOT PORT
set -e
stubs=$(cd "$(dirname "$0")" && pwd)
root=${1:-/tmp/fundupdate}
port=${2:-8765}
dotnet build -nologo -v q "$stubs/dataupdater/dataupdater.vbproj" -o "$root/dataupdater" >/dev/null
rm -rf "$root/site" && mkdir -p "$root/site" && cp -r "$stubs/site/." "$root/site/"
for dir in "$stubs"/packages/*; do
  n=$(basename "$dir")
  rm -rf "$root/package" && cp -r "$dir" "$root/package" && cp "$root/dataupdater/dataupdater.exe" "$root/package/"
  mkdir -p "$root/site/$n" && (cd "$root/package" && python3 -m zipfile -c "$root/site/$n/update.exe" *)
done
rm -rf "$root/package"
cp "$(readlink -f "$(command -v mono)")" "$root/fundupdate"
[ -d "$root/home" ] && exit 0
mkdir -p "$root/client" "$root/share/data"
echo "Stand-in Fundraiser database." > "$root/share/data/fundraiser.db"
keys="$root/home/.mono/registry/CurrentUser/software/prinofen/fundraiser 7.0/application paths"
mkdir -p "$keys"
cat > "$keys/values.xml" <<XML
<values>
<value name="Application" type="string">$root/client/</value>
<value name="Database" type="string">$root/share/data\\</value>
<value name="SAK" type="string">STAND-IN-SAK</value>
<value name="AutoUpdateURL" type="string">http://127.0.0.1:$port/</value>
<value name="ECommUrl" type="string">http://127.0.0.1:$port/</value>
</values>
XML
mkdir -p "$root/home/.config/fontconfig"
cat > "$root/home/.config/fontconfig/fonts.conf" <<XML
<?xml version="1.0"?>
<!DOCTYPE fontconfig SYSTEM "fonts.dtd">
<fontconfig>
<alias binding="same"><family>Microsoft Sans Serif</family><prefer><family>Liberation Sans</family></prefer></alias>
</fontconfig>
XML

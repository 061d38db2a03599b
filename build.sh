#!/usr/bin/env bash
# Builds every part into bin/: the native stand-ins (stubs/native/*.c) with gcc, then the
# solution with dotnet, then the sample device folder.
set -e
cd "$(dirname "$0")"
mkdir -p bin/device
for c in stubs/native/*.c; do
  [ -e "$c" ] || continue
  gcc -shared -fPIC -O2 -o "bin/lib$(basename "$c" .c).so" "$c" -lm
done
dotnet build MobileID.slnx -nologo -v q -clp:ErrorsOnly
cp -r stubs/device/. bin/device/

#!/bin/bash
# Lays out the stand-in device (see README): the device programs in /Windows, which goes on
# PATH as the device's program folder, and the Packages partition /Packages. Then runs the
# given command there, with MONO_IOMAP=all so that the code's paths with backslashes work.
set -e
program="$(dirname "$0")/native/bin/DeviceProgram"
mkdir -p /Windows /Packages
for name in BSPUpdate EraseDataPart Softreset explorer UploadServer; do
  cmp -s "$program" "/Windows/$name.exe" || install -m 755 "$program" "/Windows/$name.exe"
done
export PATH="/Windows:$PATH" MONO_IOMAP=all
exec "$@"

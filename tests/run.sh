#!/bin/bash
# Builds the program, the stand-ins and the tests, runs the tests under Xvfb (with a window
# manager, which Mono needs to activate windows for SendKeys) and ends with "N passed, N failed".
set -e
cd "$(dirname "$0")"
dotnet build FSXNative3D.Tests.vbproj -nologo -v q
cd bin/Debug/net48
rm -f results.xml
export MONO_IOMAP=all MONO_WINFORMS_XIM_STYLE=disabled
set +e
xvfb-run -a -s "-screen 0 1280x1024x24" sh -c 'openbox >/dev/null 2>&1 & sleep 1; mono xunit.console.exe FSXNative3D.Tests.dll -noshadow -appdomains denied -parallel none -xml results.xml "$@"' run "$@"
code=$?
set -e
total=$(grep -o 'total="[0-9]*"' results.xml | head -1 | grep -o '[0-9]*')
failed=$(grep -o 'failed="[0-9]*"' results.xml | head -1 | grep -o '[0-9]*')
echo "$((total - failed)) passed, $failed failed"
exit $code

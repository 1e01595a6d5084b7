#!/usr/bin/env bash
# Builds the whole solution; `bash build.sh test` then runs every test project.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
# kernel32 ini-API stand-in for Mono (stubs/kernel32); Common.VB copies it beside every program and test
mkdir -p stubs/kernel32/bin && gcc -shared -fPIC -O2 -o stubs/kernel32/bin/libkernel32.so stubs/kernel32/kernel32.c
# Tfd.dll phone-book stand-in for Mono (stubs/Tfd); 078 copies it beside the program
mkdir -p stubs/Tfd/bin && gcc -shared -fPIC -O2 -o stubs/Tfd/bin/libTfd.so stubs/Tfd/tfd.c -lm
# MwmOnrmXml.dll ÖNORM reader stand-in for Mono (stubs/MwmOnrmXml); 017 copies it beside the program
mkdir -p stubs/MwmOnrmXml/bin && gcc -shared -fPIC -O2 -o stubs/MwmOnrmXml/bin/libMwmOnrmXml.so stubs/MwmOnrmXml/mwmonrmxml.c
# Java tools started by the e-invoice converter 047 (stubs/ERechnungTools: Saxon, KoSIT validator and Mustang stand-ins; README)
t=stubs/ERechnungTools; rm -rf $t/bin && mkdir -p $t/bin/classes $t/bin/converter $t/bin/validator $t/bin/ZUGFeRD
javac -nowarn -d $t/bin/classes -cp /usr/share/java/pdfbox2.jar $(find $t/src -name '*.java')
cp -r $t/converter/xsl $t/bin/converter/ && cp $t/validator/scenarios.xml $t/bin/validator/ && cp $t/validator/scenarios.xml $t/bin/classes/
printf 'Class-Path: /usr/share/java/pdfbox2.jar /usr/share/java/fontbox2.jar /usr/share/java/commons-logging.jar\n' > $t/bin/manifest
jar -c -f $t/bin/converter/saxon-he-12.5.jar -C $t/bin/classes net
jar -c -f $t/bin/validator/validationtool-1.5.0-standalone.jar -e erechnungtools.Validator -C $t/bin/classes erechnungtools
jar -c -f $t/bin/ZUGFeRD/Mustang-CLI-2.15.1.jar -e erechnungtools.Mustang -m $t/bin/manifest -C $t/bin/classes erechnungtools -C $t/bin/classes scenarios.xml
# user32 hotkey stand-in for Mono (stubs/user32); 016 copies it beside the program
mkdir -p stubs/user32/bin && gcc -shared -fPIC -O2 -o stubs/user32/bin/libUser32.so stubs/user32/user32.c
dotnet build Enterprise.sln -nologo -v:q -clp:ErrorsOnly
[ "${1:-}" = "test" ] || exit 0

if [ -z "${DISPLAY:-}" ] && command -v Xvfb >/dev/null; then
  Xvfb :99 -nolisten tcp >/dev/null 2>&1 & XVFB=$!
  trap 'kill $XVFB 2>/dev/null || true' EXIT
  export DISPLAY=:99
fi
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
mkdir -p testresults
passed=0; failed=0; rc=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  name=$(basename "$dll" .dll)
  # one test class at a time: the programs keep process-wide state (registry, DMS, console)
  mono "$runner" "$dll" -noappdomain -parallel none -xml "testresults/$name.xml" || rc=1
  p=$(grep -o 'passed="[0-9]*"' "testresults/$name.xml" | head -1 | tr -dc 0-9); passed=$((passed + ${p:-0}))
  f=$(grep -o 'failed="[0-9]*"' "testresults/$name.xml" | head -1 | tr -dc 0-9); failed=$((failed + ${f:-0}))
done
for proj in tests/Net10.Tests/Net10.Tests.csproj tests/Net10.Tests.Windows/Net10.Tests.Windows.csproj; do
  dotnet test "$proj" --no-build -nologo | tee testresults/net10.log || rc=1
  p=$(grep -o 'Passed: *[0-9]*' testresults/net10.log | tail -1 | tr -dc 0-9); passed=$((passed + ${p:-0}))
  f=$(grep -o 'Failed: *[0-9]*' testresults/net10.log | tail -1 | tr -dc 0-9); failed=$((failed + ${f:-0}))
done
echo "$passed passed, $failed failed"
exit $rc

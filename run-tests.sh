#!/bin/sh
# Builds everything and runs all the tests: under Mono, windows under Xvfb in the forms' font, with
# stubs/ on PATH, a registry and a task folder of their own, the SMTP stand-in on 127.0.0.2 and the
# PDF printer.
set -e
cd "$(dirname "$0")"
dotnet build Recalls.sln
sh stubs/printer-setup.sh
export LANG=en_AU.UTF-8 MONO_IOMAP=all PATH="$PWD/stubs:$PATH" FONTCONFIG_FILE="$PWD/stubs/fonts.conf"
export MONO_REGISTRY_PATH="$(mktemp -d)" SCHTASKS_DIR="$(mktemp -d)" RECALLS_MAILDIR="$(mktemp -d)/Maildir"
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.2:25 -c aiosmtpd.handlers.Mailbox "$RECALLS_MAILDIR" &
smtp=$!
trap 'kill $smtp' EXIT
for i in 1 2 3 4 5 6 7 8 9 10; do /usr/bin/python3 -c 'import socket; socket.create_connection(("127.0.0.2", 25))' 2>/dev/null && break; sleep 1; done
xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/*/bin/Debug/*.Tests.dll -parallel none -noshadow

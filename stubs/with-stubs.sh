#!/bin/bash
# Runs a command beside the stand-ins of this folder: Mono's registry holding the capture install's
# values, a working copy of the sample server folder, the ACSystem database stand-in on port 14330
# and the Explorer stand-in. The stand-ins are built by the README's test command.
set -e
stubs=$(cd "$(dirname "$0")" && pwd)
work=$(mktemp -d)
export CAPTURE_SERVER=$work/CaptureSV MONO_REGISTRY_PATH=$stubs/registry MONO_IOMAP=all
export systemroot=$stubs/explorer/bin/Debug/net48
cp -r "$stubs/server" "$CAPTURE_SERVER"
sed -i "s|%CAPTURE_SERVER%|$CAPTURE_SERVER|g" "$CAPTURE_SERVER"/PubTypes/*/*.xml
mono "$stubs/ACSystem/bin/Debug/net48/ACSystem.exe" 14330 "$stubs/ACSystem/ACSystem.sql" &
db=$!
trap 'kill $db; rm -rf "$work"' EXIT
until (echo > /dev/tcp/127.0.0.1/14330) 2> /dev/null; do sleep 0.2; done
"$@"

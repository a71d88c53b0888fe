#!/usr/bin/env bash
# Starts ValviZa with its stand-ins, on $DISPLAY or under Xvfb when there is none.
source "$(dirname "$0")/setup.sh"
cd "$APP"
if [ -n "${DISPLAY:-}" ]; then exec mono ValviZa.exe "$@"; fi
exec xvfb-run -a -s "-screen 0 1280x800x24" mono ValviZa.exe "$@"

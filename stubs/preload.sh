#!/bin/bash
# Runs a command with the pty modem-line stand-in (ptymodem.c) preloaded, building it with gcc first.
here=$(cd "$(dirname "$0")" && pwd)
gcc -shared -fPIC -O2 -o "$here/ptymodem.so" "$here/ptymodem.c" -ldl || exit 1
LD_PRELOAD="$here/ptymodem.so${LD_PRELOAD:+:$LD_PRELOAD}" exec "$@"

#!/bin/sh
# Stand-in for an instrument on a serial port (stubs/serial-line): a socat pseudo-terminal pair whose
# program end is named like a serial port (default /dev/ttyUSB9, so SerialPort.GetPortNames lists it),
# instrument.py on the other end, and serialshim.so, which the program must be started with
# (LD_PRELOAD) so that Mono's SerialPort can open a pty.
#   serial-line.sh build                         build the shim, print its path
#   serial-line.sh start [-p PORT] KIND ARGS...   start socat and the instrument (see instrument.py -h)
#   serial-line.sh key [-p PORT]                  press the instrument's record key (SIGUSR1)
#   serial-line.sh stop [-p PORT]                 stop them
set -e
here=$(cd "$(dirname "$0")" && pwd)
so="$here/bin/serialshim.so"
cmd=$1; shift
port=/dev/ttyUSB9
if [ "$1" = "-p" ]; then port=$2; shift 2; fi
run=/tmp/serial-line-$(basename "$port")

build() {
    if [ ! -f "$so" ] || [ "$here/serialshim.c" -nt "$so" ]; then
        mkdir -p "$here/bin"
        gcc -shared -fPIC -O2 -o "$so.$$.tmp" "$here/serialshim.c" -ldl && mv -f "$so.$$.tmp" "$so"
    fi
}

stop() {
    for p in instrument socat; do
        if [ -f "$run/$p.pid" ]; then
            pid=$(cat "$run/$p.pid"); kill "$pid" 2>/dev/null || true; rm -f "$run/$p.pid"
            while kill -0 "$pid" 2>/dev/null; do sleep 0.05; done
        fi
    done
    rm -f "$port" "$run/dev"
}

case "$cmd" in
build)
    build; echo "$so" ;;
start)
    build; stop; mkdir -p "$run"
    socat PTY,link="$port",raw,echo=0 PTY,link="$run/dev",raw,echo=0 >/dev/null 2>"$run/socat.log" &
    echo $! >"$run/socat.pid"
    i=0; while [ ! -e "$port" ] || [ ! -e "$run/dev" ]; do i=$((i+1)); [ $i -lt 50 ] || exit 1; sleep 0.1; done
    python3 "$here/instrument.py" "$run/dev" "$@" >/dev/null 2>"$run/instrument.log" &
    echo $! >"$run/instrument.pid"
    echo "port $port ready; start the program with LD_PRELOAD=$so (log: $run/instrument.log)" ;;
key)
    kill -USR1 "$(cat "$run/instrument.pid")" ;;
stop)
    stop ;;
*)
    sed -n '2,10p' "$0"; exit 2 ;;
esac

#!/usr/bin/env bash
# Stand-in for a serial GPS receiver.
#   gps.sh run CMD...                 builds the ioctl shim and runs CMD with it preloaded
#                                     (the host, or the tests, must run this way to open a pty)
#   gps.sh feed FOLDER LAT,LON...     links FOLDER/COM3 to one end of a socat pty pair and writes
#                                     GPGGA and GPRMC sentences for the positions (decimal degrees,
#                                     west negative) to the other end, about one a second, in turn,
#                                     until it is stopped
set -eu
here="$(cd "$(dirname "$0")" && pwd)"
shim="$here/bin/shim.so"
if [ ! -f "$shim" ] || [ "$here/shim.c" -nt "$shim" ]; then
  mkdir -p "$here/bin"
  gcc -shared -fPIC -O2 -o "$shim" "$here/shim.c" -ldl
fi
mode="${1:-}"; shift || true
case "$mode" in
  run)
    LD_PRELOAD="$shim${LD_PRELOAD:+:$LD_PRELOAD}" exec "$@" ;;
  feed)
    dir="$1"; shift
    rm -f "$dir/COM3" "$dir/COM3.feed"
    socat "pty,raw,echo=0,link=$dir/COM3" "pty,raw,echo=0,link=$dir/COM3.feed" &
    socat_pid=$!
    trap 'kill $socat_pid 2>/dev/null; rm -f "$dir/COM3" "$dir/COM3.feed"' EXIT
    trap 'exit 0' TERM INT
    while [ ! -e "$dir/COM3.feed" ]; do sleep 0.1; done
    exec 3>"$dir/COM3.feed"
    while true; do
      for pos in "$@"; do
        body=$(awk -v p="$pos" -v t="$(date -u +%H%M%S).00" -v d="$(date -u +%d%m%y)" 'BEGIN {
          split(p, a, ","); lat = a[1]; lon = a[2]
          ns = lat < 0 ? "S" : "N"; ew = lon < 0 ? "W" : "E"; lat = lat < 0 ? -lat : lat; lon = lon < 0 ? -lon : lon
          la = sprintf("%02d%07.4f", int(lat), (lat - int(lat)) * 60); lo = sprintf("%03d%07.4f", int(lon), (lon - int(lon)) * 60)
          print "GPGGA," t "," la "," ns "," lo "," ew ",1,08,0.9,100.0,M,0.0,M,,"
          print "GPRMC," t ",A," la "," ns "," lo "," ew ",0.0,0.0," d ",,,A" }')
        while IFS= read -r s; do
          c=0
          for ((i = 0; i < ${#s}; i++)); do printf -v o '%d' "'${s:i:1}"; c=$((c ^ o)); done
          printf '$%s*%02X\r\n' "$s" "$c" >&3
        done <<< "$body"
        sleep 1
      done
    done ;;
  *)
    echo "usage: gps.sh run CMD... | gps.sh feed FOLDER LAT,LON..." >&2; exit 2 ;;
esac

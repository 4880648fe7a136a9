# Sourced by the commands in tools/: starts the servers of the stand-ins in a temporary folder,
# waits for their ports, and stops them by process id when the command ends.
work=$(mktemp -d)
pids=""
trap 'kill -9 $pids 2>/dev/null || true; rm -rf "$work"' EXIT

start_server() { # name port command...
  local name=$1 port=$2
  shift 2
  "$@" > "$work/$name.log" 2>&1 &
  pids="$pids $!"
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
}

# Azurite's blob service on 127.0.0.1:10000.
start_azurite() {
  [ -x tools/node_modules/.bin/azurite-blob ] || (cd tools && npm ci --no-audit --no-fund)
  start_server azurite 10000 tools/node_modules/.bin/azurite-blob --blobHost 127.0.0.1 --location "$work/azurite" --skipApiVersionCheck
}

# The update server's stand-in on 127.0.0.1:2121, on a copy of stubs/UpdateServer.
start_update_server() {
  mkdir -p "$work/ftp" && cp stubs/UpdateServer/quararexwv.* "$work/ftp/"
  start_server ftp 2121 /usr/bin/python3 stubs/UpdateServer/ftpserver.py "$work/ftp"
}

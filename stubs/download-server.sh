#!/usr/bin/env bash
# Stand-in for the download server: Debian's nginx serves stubs/downloads over HTTPS as
# downloads.example on 127.0.0.1:443. At start it makes a throwaway CA and a server certificate
# for that name, has Mono trust the CA (cert-sync --user) and points the name at 127.0.0.1 in
# /etc/hosts. It runs in the foreground: start it in the background and end it by its PID.
set -e
downloads=$(cd "$(dirname "$0")" && pwd)/downloads
state=$(mktemp -d)
cd "$state"
openssl req -x509 -newkey rsa:2048 -nodes -days 2 -subj "/CN=download stand-in CA ${state##*/}" \
  -keyout ca.key -out ca.pem 2>/dev/null
openssl req -newkey rsa:2048 -nodes -subj /CN=downloads.example -keyout server.key -out server.csr 2>/dev/null
echo subjectAltName=DNS:downloads.example > san
openssl x509 -req -in server.csr -CA ca.pem -CAkey ca.key -CAcreateserial -days 2 -extfile san \
  -out server.pem 2>/dev/null
cert-sync --quiet --user ca.pem
grep -q ' downloads.example$' /etc/hosts || echo '127.0.0.1 downloads.example' >> /etc/hosts
cat > nginx.conf <<CONF
daemon off;
pid $state/nginx.pid;
error_log stderr;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:443 ssl;
    server_name downloads.example;
    ssl_certificate $state/server.pem;
    ssl_certificate_key $state/server.key;
    root "$downloads";
  }
}
CONF
exec nginx -e stderr -c "$state/nginx.conf"

#!/usr/bin/env bash
# Starts the outside servers the background jobs send to, on this machine, when they do not
# answer yet: an SMTP sink on 127.0.0.1:2525 (Debian's python3-aiosmtpd; each message is kept as a
# file in the maildir $MIRELIA_HOSTS_DIR/mail, new messages under mail/new) and Azurite's blob
# service on 127.0.0.1:10000 (npm package azurite; data in $MIRELIA_HOSTS_DIR/azurite).
# The seeded RemoteServer rows point at them. $MIRELIA_HOSTS_DIR defaults to /tmp/mirelia-hosts.
set -euo pipefail
dir=${MIRELIA_HOSTS_DIR:-/tmp/mirelia-hosts}
mkdir -p "$dir/mail/tmp" "$dir/mail/new" "$dir/mail/cur" "$dir/azurite"
answers() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
wait_for() { for _ in $(seq 60); do answers "$1" && return 0; sleep 0.5; done; return 1; }

if ! answers 2525; then
  nohup /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$dir/mail" >"$dir/smtp.log" 2>&1 &
  wait_for 2525 || { echo "hosts/start.sh: the SMTP sink did not start, see $dir/smtp.log" >&2; exit 1; }
fi
if ! answers 10000; then
  nohup azurite-blob --blobHost 127.0.0.1 --blobPort 10000 --location "$dir/azurite" --silent >"$dir/azurite.log" 2>&1 &
  wait_for 10000 || { echo "hosts/start.sh: Azurite did not start, see $dir/azurite.log" >&2; exit 1; }
fi
echo "SMTP sink on 127.0.0.1:2525 (messages in $dir/mail/new), Azurite blob service on 127.0.0.1:10000"

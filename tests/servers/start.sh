#!/bin/bash
# Real mail servers for MailMgr's send/receive tests, on 127.0.0.1 only (run as root, Debian 12;
# no systemd needed, no stdin needed; safe to run again: it restarts both servers).
#
#   POP3  dovecot  127.0.0.1:110  USER/PASS, APOP (greeting carries <timestamp>), AUTH PLAIN/LOGIN/CRAM-MD5
#   SMTP  postfix  127.0.0.1:25   no AUTH needed from 127.0.0.0/8; AUTH PLAIN/LOGIN/CRAM-MD5 offered
#   No TLS anywhere (no STLS/STARTTLS offered). Hostname in banners: mail.mailmgr.test
#
# Accounts (same values in account.env, KEY=VALUE, for the tests to read):
#   user taro    password secret    address taro@mailmgr.test
#   user hanako  password secret2   address hanako@mailmgr.test
# The POP3 user name may also be given as the full address (taro@mailmgr.test).
# SMTP: mail to these addresses lands in their POP3 mailbox within a second; other
# @mailmgr.test users are refused (550); any other domain is accepted and discarded.
#
# Usage:
#   start.sh           install dovecot/postfix if missing, install config, (re)start, wait for ports
#   start.sh --clear   empty all test mailboxes and postfix's queue (same as clear.sh)
#   start.sh --stop    stop both servers
# Maildirs: /var/mail/mailmgr-test/<user>/Maildir (owner: system user "mailmgr"); deliver.sh
# drops a raw message file into one as-is. Logs: /var/log/mailmgr-{dovecot,postfix}.log
set -euo pipefail

here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
# shellcheck source=account.env
. "$here/account.env"

DOVECOT_CONF=/etc/dovecot/mailmgr-test.conf
DOVECOT_PASSWD=/etc/dovecot/mailmgr-test.passwd
VMAILBOX=/etc/postfix/mailmgr-vmailbox
users=("$MAIL_USER:$MAIL_PASS" "$MAIL_USER2:$MAIL_PASS2")

log() { echo "[mail-servers] $*"; }
die() { echo "[mail-servers] ERROR: $*" >&2; exit 1; }

[ "$(id -u)" = 0 ] || die "must run as root"

# --- helpers -----------------------------------------------------------------------------
# prints the first line the server on 127.0.0.1:$1 sends (empty if nothing answers)
banner() {
    timeout 3 bash -c "exec 3<>/dev/tcp/127.0.0.1/$1 && head -n1 <&3" 2>/dev/null | tr -d '\r' || true
}

wait_banner() { # port prefix seconds
    local i
    for ((i = 0; i < $3 * 5; i++)); do
        case "$(banner "$1")" in "$2"*) return 0 ;; esac
        sleep 0.2
    done
    return 1
}

# true while something accepts connections on 127.0.0.1:$1 (also catches 0.0.0.0 listeners)
port_in_use() { timeout 2 bash -c "exec 3<>/dev/tcp/127.0.0.1/$1" 2>/dev/null; }

wait_pid_gone() { # pid
    local i
    for ((i = 0; i < 100; i++)); do kill -0 "$1" 2>/dev/null || return 0; sleep 0.1; done
    kill -9 "$1" 2>/dev/null || true
}

stop_servers() { # signals both, then waits for both
    local pf_pid="" dc_pid=""
    if command -v postfix >/dev/null && postfix status >/dev/null 2>&1; then
        log "stopping postfix"
        pf_pid="$(tr -dc 0-9 2>/dev/null </var/spool/postfix/pid/master.pid || true)"
        postfix stop >/dev/null 2>&1 || true
    fi
    # any dovecot using the default base_dir (ours, or one started by the package's init script)
    dc_pid="$(tr -dc 0-9 2>/dev/null </run/dovecot/master.pid || true)"
    if [ -n "$dc_pid" ] && kill -0 "$dc_pid" 2>/dev/null; then
        log "stopping dovecot (pid $dc_pid)"
        kill "$dc_pid" 2>/dev/null || true
    else
        dc_pid=""
    fi
    [ -z "$pf_pid" ] || wait_pid_gone "$pf_pid"
    [ -z "$dc_pid" ] || wait_pid_gone "$dc_pid"
}

clear_mailboxes() {
    # queued mail first, so nothing old arrives after the clear
    if command -v postsuper >/dev/null && [ -d /var/spool/postfix/deferred ]; then
        postsuper -d ALL >/dev/null 2>&1 || true
    fi
    # delete the messages but keep dovecot-uidlist, so UIDLs are never reused
    local d
    for d in "$MAIL_ROOT"/*/Maildir; do
        [ -d "$d" ] || continue
        find "$d/new" "$d/cur" "$d/tmp" -type f -delete 2>/dev/null || true
    done
    log "mailboxes cleared"
}

case "${1:-}" in
    --clear) clear_mailboxes; exit 0 ;;
    --stop) stop_servers; exit 0 ;;
    "") ;;
    *) die "unknown option $1 (use --clear or --stop)" ;;
esac

t0=$SECONDS

# --- 1. packages -------------------------------------------------------------------------
need=()
for p in postfix dovecot-core dovecot-pop3d; do
    dpkg-query -W -f='${Status}' "$p" 2>/dev/null | grep -q 'install ok installed' || need+=("$p")
done
if ((${#need[@]})); then
    log "installing ${need[*]}"
    export DEBIAN_FRONTEND=noninteractive
    debconf-set-selections <<'EOF'
postfix postfix/main_mailer_type select No configuration
postfix postfix/mailname string mail.mailmgr.test
EOF
    # keep the packages' init scripts from starting the daemons with their stock config
    if [ ! -e /usr/sbin/policy-rc.d ]; then
        printf '#!/bin/sh\nexit 101\n' >/usr/sbin/policy-rc.d
        chmod 755 /usr/sbin/policy-rc.d
        trap 'rm -f /usr/sbin/policy-rc.d' EXIT
        added_policy=1
    fi
    apt_opts=(-q -y -o DPkg::Lock::Timeout=300 -o Dpkg::Options::=--force-confdef -o Dpkg::Options::=--force-confold)
    apt-get "${apt_opts[@]}" update </dev/null >/dev/null || log "apt-get update failed, trying install anyway"
    apt-get "${apt_opts[@]}" install --no-install-recommends "${need[@]}" </dev/null >/tmp/mailmgr-apt.log 2>&1 ||
        { tail -20 /tmp/mailmgr-apt.log >&2; die "apt-get install failed (log: /tmp/mailmgr-apt.log)"; }
    if [ -n "${added_policy:-}" ]; then
        rm -f /usr/sbin/policy-rc.d
        trap - EXIT
    fi
fi

# --- 2. stop old instances ---------------------------------------------------------------
stop_servers
for port in 25 110; do
    for ((i = 0; i < 25; i++)); do port_in_use "$port" || break; sleep 0.2; done
    if port_in_use "$port"; then
        ss -Hltnp "sport = :$port" >&2 2>/dev/null || true
        die "port $port on 127.0.0.1 is in use by another program"
    fi
done

# --- 3. user, mailboxes, configuration ---------------------------------------------------
if ! getent passwd "$MAIL_OWNER" >/dev/null; then
    grp=(--user-group)
    if getent group "$MAIL_OWNER" >/dev/null; then grp=(-g "$MAIL_OWNER"); fi
    useradd --system "${grp[@]}" --home-dir "$MAIL_ROOT" --no-create-home \
        --shell /usr/sbin/nologin "$MAIL_OWNER"
fi
uid="$(id -u "$MAIL_OWNER")"
gid="$(id -g "$MAIL_OWNER")"

install -d -o "$MAIL_OWNER" -g "$MAIL_OWNER" -m 0755 "$MAIL_ROOT"
chown -R "$MAIL_OWNER:$MAIL_OWNER" "$MAIL_ROOT" # in case the user was made anew
: >"$DOVECOT_PASSWD.new"
: >"$VMAILBOX.new"
for u in "${users[@]}"; do
    name="${u%%:*}" pass="${u#*:}"
    for sub in "" /Maildir /Maildir/cur /Maildir/new /Maildir/tmp; do
        install -d -o "$MAIL_OWNER" -g "$MAIL_OWNER" -m 0700 "$MAIL_ROOT/$name$sub"
    done
    printf '%s:{PLAIN}%s\n' "$name" "$pass" >>"$DOVECOT_PASSWD.new"
    printf '%s@%s %s/Maildir/\n' "$name" "$MAIL_DOMAIN" "$name" >>"$VMAILBOX.new"
done
chown root:dovecot "$DOVECOT_PASSWD.new"
chmod 0640 "$DOVECOT_PASSWD.new"
mv -f "$DOVECOT_PASSWD.new" "$DOVECOT_PASSWD"
mv -f "$VMAILBOX.new" "$VMAILBOX"
install -m 0644 "$here/dovecot.conf" "$DOVECOT_CONF"

# keep a copy of a postfix config that is not ours, once
for f in main.cf master.cf; do
    if [ -f "/etc/postfix/$f" ] && ! grep -q 'MailMgr tests' "/etc/postfix/$f" &&
        [ ! -e "/etc/postfix/$f.pre-mailmgr" ]; then
        cp -p "/etc/postfix/$f" "/etc/postfix/$f.pre-mailmgr"
    fi
done
install -m 0644 "$here/main.cf" /etc/postfix/main.cf
install -m 0644 "$here/master.cf" /etc/postfix/master.cf
postconf -e "virtual_uid_maps = static:$uid" "virtual_gid_maps = static:$gid"
install -d -o postfix -g root -m 0700 /var/spool/postfix/private
touch /var/log/mailmgr-postfix.log /var/log/mailmgr-dovecot.log

# --- 4. start ------------------------------------------------------------------------------
log "starting dovecot"
# a stale socket here would make dovecot's auth retry it for 5 s (see dovecot.conf: anvil)
rm -f /run/dovecot/anvil-auth-penalty
dovecot -c "$DOVECOT_CONF" </dev/null >>/var/log/mailmgr-dovecot.log 2>&1 ||
    { tail -20 /var/log/mailmgr-dovecot.log >&2; die "dovecot did not start"; }

log "starting postfix"
# daemons must not keep our stdout/stderr open (a caller piping this script would hang)
postfix start </dev/null >>/var/log/mailmgr-postfix.log 2>&1 ||
    { tail -20 /var/log/mailmgr-postfix.log >&2; die "postfix did not start"; }

wait_banner 110 "+OK" 30 || { tail -20 /var/log/mailmgr-dovecot.log >&2; die "no POP3 answer on 127.0.0.1:110"; }
wait_banner 25 "220" 30 || { tail -20 /var/log/mailmgr-postfix.log >&2; die "no SMTP answer on 127.0.0.1:25"; }
[ -S /var/spool/postfix/private/auth ] || die "dovecot's auth socket for postfix is missing"

log "ready in $((SECONDS - t0)) s: POP3 127.0.0.1:110, SMTP 127.0.0.1:25, account $MAIL_USER/$MAIL_PASS <$MAIL_ADDR>"

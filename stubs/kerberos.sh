#!/usr/bin/env bash
# Stand-in for Windows sign-in (integrated security): a throwaway Kerberos realm in a temporary
# folder, made with Debian's krb5-kdc, krb5-admin-server and krb5-user (nothing in /etc). It makes a
# principal for this user and one for each service name SqlClient asks for (MSSQLSvc/HOST:PORT and
# MSSQLSvc/HOST:INSTANCE, as typed and lowercase), starts krb5kdc on loopback and runs kinit.
# Source it: it exports KRB5_CONFIG, KRB5_KDC_PROFILE and KRB5CCNAME.
dir=${PELVAVEL_KRB_DIR:-${TMPDIR:-/tmp}/pelvavel-krb}
realm=PELVAVEL.LOCAL
kdc_port=${PELVAVEL_KDC_PORT:-18888}
conf=$(dirname "${BASH_SOURCE[0]}")/SqlServer/App.config
instance=$(sed -n 's/.*key="Instance" value="\([^"]*\)".*/\1/p' "$conf")
port=$(sed -n 's/.*key="Port" value="\([^"]*\)".*/\1/p' "$conf")
export KRB5_CONFIG=$dir/krb5.conf KRB5_KDC_PROFILE=$dir/kdc.conf KRB5CCNAME=FILE:$dir/ccache
if [ ! -f "$dir/principal" ]; then
  mkdir -p "$dir"
  cat > "$KRB5_CONFIG" <<CONF
[libdefaults]
  default_realm = $realm
  dns_lookup_kdc = false
  dns_lookup_realm = false
  rdns = false
[realms]
  $realm = {
    kdc = localhost:$kdc_port
  }
[domain_realm]
  localhost = $realm
  $(hostname) = $realm
CONF
  cat > "$KRB5_KDC_PROFILE" <<CONF
[kdcdefaults]
  kdc_listen = localhost:$kdc_port
  kdc_tcp_listen = localhost:$kdc_port
[realms]
  $realm = {
    database_name = $dir/principal
    key_stash_file = $dir/stash
    acl_file = $dir/kadm5.acl
  }
[logging]
  kdc = FILE:$dir/kdc.log
CONF
  kdb5_util create -s -r $realm -P "$(head -c 12 /dev/urandom | base64)" > /dev/null 2>&1
  kadmin.local -r $realm -q "addprinc -pw pelvavel $(whoami)" > /dev/null 2>&1
  for host in localhost $(hostname); do
    for svc in $port $instance ${instance,,}; do
      kadmin.local -r $realm -q "addprinc -randkey MSSQLSvc/$host:$svc" > /dev/null 2>&1
    done
  done
fi
if ! pgrep -f "krb5kdc.*$dir" > /dev/null; then
  krb5kdc -P "$dir/kdc.pid" -r $realm -n > /dev/null 2>&1 &
  sleep 1
fi
echo pelvavel | kinit "$(whoami)" > /dev/null

# Stand-in for the Windows domain sign-in that "integrated security=SSPI" needs: Debian's MIT
# Kerberos on loopback. Sourced by start.sh: it makes a realm in $RUN/krb5 (keys made here and
# now, none committed), a principal for the current user and for the database server's service
# name, starts the KDC, gets the user a ticket and exports KRB5_CONFIG and KRB5CCNAME.
K=$RUN/krb5
export KRB5_CONFIG=$K/krb5.conf KRB5_KDC_PROFILE=$K/kdc.conf KRB5CCNAME=FILE:$K/ccache
if ! { [ -f "$K/kdc.pid" ] && kill -0 "$(cat "$K/kdc.pid")" 2>/dev/null; }; then
  rm -rf "$K" && mkdir -p "$K"
  printf '[libdefaults]\n default_realm = CAMBIAIVA.TEST\n dns_canonicalize_hostname = false\n rdns = false\n[realms]\n CAMBIAIVA.TEST = {\n  kdc = 127.0.0.1:18088\n }\n' > "$KRB5_CONFIG"
  printf '[kdcdefaults]\n kdc_ports = 18088\n kdc_tcp_ports = 18088\n[realms]\n CAMBIAIVA.TEST = {\n  database_name = %s/principal\n  key_stash_file = %s/stash\n  acl_file = %s/kadm5.acl\n }\n' "$K" "$K" "$K" > "$KRB5_KDC_PROFILE"
  kdb5_util create -s -r CAMBIAIVA.TEST -P "$(head -c 32 /dev/urandom | base64)" > /dev/null
  kadmin.local -q "addprinc -randkey $(whoami)" > /dev/null 2>&1
  kadmin.local -q "addprinc -randkey MSSQLSvc/localhost" > /dev/null 2>&1
  kadmin.local -q "ktadd -k $K/user.keytab $(whoami)" > /dev/null
  krb5kdc -P "$K/kdc.pid"
fi
klist -s || kinit -k -t "$K/user.keytab" "$(whoami)"

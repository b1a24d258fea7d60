# Test SMTP peer: plain+STARTTLS on 10025, implicit TLS on 10465, PIPELINING on 10026.
# AUTH LOGIN/PLAIN/CRAM-MD5 for alice/secret. Each message goes to <out>/<n>.json.
import sys, ssl, warnings, json, hmac, base64, asyncio, itertools, os
from aiosmtpd.controller import Controller
from aiosmtpd.smtp import AuthResult, LoginPassword

cert, key, out = sys.argv[1], sys.argv[2], sys.argv[3]
warnings.simplefilter('ignore')
USERS = {b'alice': b'secret'}
counter = itertools.count(1)

def check(server, sess, envelope, mechanism, auth_data):
    ok = isinstance(auth_data, LoginPassword) and USERS.get(auth_data.login) == auth_data.password
    return AuthResult(success=ok, handled=False)

class Handler:
    def __init__(self, pipelining=False, implicit=False):
        self.pipelining = pipelining
        self.implicit = implicit  # the whole connection is TLS; session.ssl stays unset

    async def handle_EHLO(self, server, sess, envelope, hostname, responses):
        sess.host_name = hostname
        if self.pipelining:
            responses.insert(1, '250-PIPELINING')
        return responses

    async def handle_RCPT(self, server, session, envelope, address, rcpt_options):
        if address.startswith('nobody@'):
            return '550 5.1.1 no such user'
        envelope.rcpt_tos.append(address)
        return '250 OK'

    async def handle_DATA(self, server, session, envelope):
        n = next(counter)
        with open(os.path.join(out, '%d.json' % n), 'w') as f:
            json.dump({'from': envelope.mail_from, 'options': envelope.mail_options,
                       'to': envelope.rcpt_tos, 'tls': self.implicit or session.ssl is not None,
                       'content': envelope.original_content.decode('latin-1')}, f)
        return '250 Message accepted'

    async def auth_CRAM__MD5(self, server, args):
        challenge = b'<%d.test@localhost>' % next(counter)
        resp = await server.challenge_auth(challenge)
        if resp is None or not isinstance(resp, bytes):
            return AuthResult(success=False, handled=False)
        user, _, digest = resp.partition(b' ')
        pw = USERS.get(user)
        ok = pw is not None and hmac.compare_digest(hmac.new(pw, challenge, 'md5').hexdigest().encode(), digest)
        return AuthResult(success=ok, handled=False)

ctx = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
ctx.load_cert_chain(cert, key)
common = dict(hostname='127.0.0.1', authenticator=check, auth_require_tls=False)
cs = [Controller(Handler(), port=10025, tls_context=ctx, **common),
      Controller(Handler(implicit=True), port=10465, ssl_context=ctx, server_hostname='localhost', **common),
      Controller(Handler(True), port=10026, **common)]
for c in cs:
    c.start()
print('ready', flush=True)
sys.stdin.read()
for c in cs:
    c.stop()

/*
 * Signs and verifies with a key given to Configure, which must run first. Signing needs a KeyBlob,
 * optionally wrapped in a KeyHolder that also supplies the random source. Verifying needs an
 * Endpoint. Encrypt returns the pair m, s, built from a fresh key pair on each attempt. Verify
 * checks the ranges of m and s and recomputes from the public key.
 */
using System;

internal sealed class AuthSession : ITagSource, ILookupSource {
	private bool sign;
	private AlgorithmBase rsaCoreImpl;
	private RandomSource2 random;

	// Interface methods

	public string Label() {
		return StringTable.qdu(-1703174302);
	}

	public void Configure(bool forSigning, CipherParameter param) {
		this.sign = forSigning;
		if (forSigning) {
			if (param is KeyHolder) {
				KeyHolder rsaBlind = (KeyHolder) param;
				random = rsaBlind.ttc();
				param = rsaBlind.ttd();
			} else {
				random = new RandomSource2();
			}
			if (!(param is KeyBlob)) {
				throw new CryptoException3(StringTable.qdu(-1703174205));
			}
			rsaCoreImpl = (KeyBlob) param;
		} else {
			if (!(param is Endpoint)) {
				throw new CryptoException3(StringTable.qdu(-1703174151));
			}
			rsaCoreImpl = (Endpoint) param;
		}
	}

	public BigNumber Modulus() {
		return rsaCoreImpl.GetKeyValue().wcy();
	}

	public BigNumber[] Encrypt(byte[] data) {
		if (!sign) {
			throw new InvalidOperationException(StringTable.qdu(-1703174273));
		}
		BigNumber m;
		BigNumber bitSize = Modulus();
		BigNumber a;
		KeyBlob privateKey;
		BigNumber s;
		KeyPair result;
		int size = bitSize.jjl();
		a = new BigNumber(1, data);
		int len = a.jjl();
		privateKey = (KeyBlob) rsaCoreImpl;
		// Data with a larger jjl() than the modulus is refused, while an equal value is allowed.
		if (len > size) {
			throw new lo(StringTable.qdu(-1703174371));
		}
		m = null;
		s = null;
		CertificateHelper drbg;
		// Each pass builds a new key pair from the private key value and the random source, and
		// the loop repeats while m.jjw() is 0.
		do {
			drbg = new CertificateHelper();
			drbg.hfq(new Session(privateKey.GetKeyValue(), random));
			result = drbg.hfq();
			m = ((Endpoint) result.sid()).adjq().rww().fgc().jjg(a).jjl(bitSize);
		} while (m.jjw() == 0);

		BigNumber c = privateKey.svd();
		s = ((KeyBlob) result.sie()).svd().jjy(m.jjv(c)).jjl(bitSize);
		return new BigNumber[] { m, s };
	}

	public bool Verify(byte[] block, BigNumber _m, BigNumber _s) {
		if (sign) {
			throw new InvalidOperationException(StringTable.qdu(-1703174351));
		}
		BigNumber bitSize;
		Endpoint publicKey = (Endpoint) rsaCoreImpl;
		bitSize = publicKey.GetKeyValue().wcy();
		BigNumber h;
		int size = bitSize.jjl();
		h = new BigNumber(1, block);
		if (h.jjl() > size) {
			throw new lo(StringTable.qdu(-1703174371));
		}
		// m must be at least BigNumber.jil and s at least BigNumber.jik, both below the modulus;
		// out-of-range values return false without throwing.
		if (_m.jjn(BigNumber.jil) < 0 || _m.jjn(bitSize) >= 0) {
			return false;
		}
		if (_s.jjn(BigNumber.jik) < 0 || _s.jjn(bitSize) >= 0) {
			return false;
		}
		FieldElement2 c = publicKey.GetKeyValue().wcx();
		FieldElement2 d = publicKey.adjq();
		FieldElement2 b = KeyTransforms.usn(c, _s, d, _m).rxe();
		// When rxf() is true for the combined result, the signature fails.
		if (b.rxf()) {
			return false;
		}
		BigNumber n = b.rww().fgc();
		return _m.jjy(n).jjl(bitSize).Equals(h);
	}
}

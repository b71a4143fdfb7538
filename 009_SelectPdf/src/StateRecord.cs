/*
 * Records a ResourceKey's kind and, for kinds 0 and 2 only, a BinaryChunk payload built with 0;
 * other kinds leave the payload null. GetMetadata passes false, the kind and the payload to a
 * TaggedEncoder.
 */
using System;

	internal sealed class StateRecord : DerEncodableBase
	{
        private int m_Tkind;
        private DerEncodableBase m_Tpayload;

        internal StateRecord(ResourceKey key)
        {
            m_Tkind = key.GetKind();

            int gtype = key.GetKind();

            if (gtype == 0 || gtype == 2)
                this.m_Tpayload = new BinaryChunk(0);
        }

        /// <summary>
        /// Null and existing records pass through unchanged, keys are wrapped, and anything else
        /// throws ArgumentException.
        /// </summary>
        internal StateRecord Wrap(object orig) 
        {
            if (orig == null || orig is StateRecord)
                return (StateRecord)orig;

            if (orig is ResourceKey)
                return new StateRecord((ResourceKey)orig);

            throw new ArgumentException("unknown type of parameter");
        }

        internal int Version()
        {
            return this.m_Tkind;
        }

        public override EncodedValue GetMetadata()
        {
            bool spatial = false;

            int q = this.m_Tkind;

            DerEncodableBase payload = this.m_Tpayload;

            var ret = new TaggedEncoder(spatial, q, payload);

            return ret;
        }
	}

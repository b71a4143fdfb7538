/*
 * Checks a certificate chain, ordered with the target at index 0 and the element nearest the trust
 * anchor last, against the options' anchors, policy settings and extension checkers. BuildChain
 * finds the anchor for the last element and then walks the list back to index 0. For each element
 * it calls ChainRules steps that share the policy tree, the name constraints and three countdown
 * counters, while the working issuer and key carry over to the next element, so the steps must run
 * in this order. Each failure is raised as IndexedItemException with the path and the index of the
 * element at fault.
 */
using System;
using System.Collections;

/// <summary>
/// Validates a certificate chain against trust anchors and policy rules
/// </summary>
internal sealed class ChainValidator
{
    /// <summary>
    /// Returns the anchor, the resulting policy tree and the target's public key. A chain with no
    /// elements, or options with no trust anchors, is rejected before any work is done.
    /// </summary>
    public ResponseContext BuildChain(RecordSet path, ChainOptions options)
    {
        ChainContext trust = null;
        if (options.GetTrustAnchors() == null)
        {
            throw new ArgumentException(StringTable.Get(-1703394148), StringTable.Get(-1703394207));
        }
        IList certs = path.CopyItems();
        int count = certs.Count;
        if (certs.Count == 0)
        {
            throw new IndexedItemException(StringTable.Get(-1703394192), null, path, 0);
        }
        ICollectionEx initialPolicies = options.GetInitialPolicies();
        try
        {
            // Any failure in this block, including a missing anchor, is rethrown with index count
            // - 1, so it points at the element nearest the anchor.
            trust = Clock.FindAnchor((ChainElement)certs[certs.Count - 1], options.GetTrustAnchors());
            if (trust == null)
            {
                throw new IndexedItemException(StringTable.Get(-1703394283), null, path, -1);
            }
            ValidateElement(trust.GetTrustedElement());
        }
        catch (Exception ex)
        {
            throw new IndexedItemException(ex.Message, ex.InnerException, path, certs.Count - 1);
        }

        int index;
        // There is one node list per depth, from 0 to count. Depth 0 holds the single anyPolicy
        // root that the policy steps grow and prune.
        IList[] policyNodes = new IList[count + 1];
        for (int j = 0; j < policyNodes.Length; j++)
        {
            policyNodes[j] = ListFactory.CreateList();
        }
        ICollectionEx anyPolicySet = new OidList();
        anyPolicySet.Add(ChainRules.AnyPolicy);
        ValidationState validPolicyTree = new ValidationState(ListFactory.CreateList(), 0, anyPolicySet, null, new OidList(), ChainRules.AnyPolicy, false);
        policyNodes[0].Add(validPolicyTree);
        ChainFlags nameConstraints = new ChainFlags();
        ICollectionEx acceptablePolicies = new OidList();

        // Each counter starts at 0 when the option demands the restriction, otherwise at count +
        // 1. For three elements that gives 4, and at most two decrements leave 2, so only
        // constraints read from the elements can bring it to 0.
        int explicitPolicy;
        if (options.IsExplicitPolicyRequired())
        {
            explicitPolicy = 0;
        }
        else
        {
            explicitPolicy = count + 1;
        }
        int inhibitAnyPolicy;
        if (options.IsAnyPolicyInhibited())
        {
            inhibitAnyPolicy = 0;
        }
        else
        {
            inhibitAnyPolicy = count + 1;
        }
        int policyMapping;
        if (options.IsPolicyMappingInhibited())
        {
            policyMapping = 0;
        }
        else
        {
            policyMapping = count + 1;
        }

        // The anchor's element supplies the first issuer and key. An anchor without an element
        // falls back to its stored name and key, and any ArgumentException here is reported at
        // index -1.
        ChainElement sign = trust.GetTrustedElement();
        ObjectIdentifier workingIssuer;
        AlgorithmCore workingKey;
        try
        {
            if (sign != null)
            {
                workingIssuer = sign.GetSubject();
                workingKey = sign.GetPublicKey();
            }
            else
            {
                workingIssuer = new ObjectIdentifier(trust.GetIssuerName());
                workingKey = trust.GetPublicKey();
            }
        }
        catch (ArgumentException ex)
        {
            throw new IndexedItemException(StringTable.Get(-1703392296), ex, path, -1);
        }
        try
        {
            // The returned value is not used here. Only an IndexedItemException from this call
            // matters, and it is rethrown against index -1.
            Clock.GetKeyAlgorithm(workingKey);
        }
        catch (IndexedItemException ex)
        {
            throw new IndexedItemException(StringTable.Get(-1703392384), ex, path, -1);
        }

        int maxPathLength = count;
        PolicyOptions targetConstraints = options.GetTargetConstraints();
        if (targetConstraints != null && !targetConstraints.Match(certs[0]))
        {
            throw new IndexedItemException(StringTable.Get(-1703392420), null, path, 0);
        }
        IList checkers = options.GetCheckers();
        // Checkers are reset once before the walk because the extension checks feed them elements
        // in chain order.
        IEnumerator checkerEnumerator = checkers.GetEnumerator();
        while (checkerEnumerator.MoveNext())
        {
            ((ChainFilter)checkerEnumerator.Current).Init(false);
        }

        ChainElement cert = null;
        for (index = certs.Count - 1; index >= 0; index--)
        {
            // Position counts from the anchor side. With count 3, index 2 is position 1, and index
            // 0, the target, is position 3, which skips the preparation block below.
            int position = count - index;
            cert = (ChainElement)certs[index];
            try
            {
                ValidateElement(cert);
            }
            catch (Exception ex)
            {
                throw new IndexedItemException(ex.Message, ex.InnerException, path, index);
            }
            ChainRules.VerifyElement(path, options, index, workingKey, workingIssuer, sign);
            ChainRules.CheckNameConstraints(path, index, nameConstraints);
            validPolicyTree = ChainRules.ProcessPolicies(path, index, acceptablePolicies, validPolicyTree, policyNodes, inhibitAnyPolicy);
            validPolicyTree = ChainRules.PrunePolicyTree(path, index, validPolicyTree);
            ChainRules.CheckExplicitPolicy(path, index, validPolicyTree, explicitPolicy);
            if (position != count)
            {
                // A version-1 element is accepted as an intermediate only at position 1 and only
                // when it equals the anchor's element. It skips the preparation block, so the
                // issuer and key stay as they were.
                if (cert != null && cert.GetVersion() == 1)
                {
                    if (position != 1 || !cert.Equals(trust.GetTrustedElement()))
                    {
                        throw new IndexedItemException(StringTable.Get(-1703392477), null, path, index);
                    }
                }
                else
                {
                    ChainRules.CheckPolicyMappings(path, index);
                    validPolicyTree = ChainRules.ApplyPolicyMappings(path, index, policyNodes, validPolicyTree, policyMapping);
                    ChainRules.UpdateNameConstraints(path, index, nameConstraints);
                    // Counters are decremented before this element's own constraints are read, so
                    // values read here take effect only for the elements after it.
                    explicitPolicy = ChainRules.DecrementExplicitPolicy(path, index, explicitPolicy);
                    policyMapping = ChainRules.DecrementPolicyMapping(path, index, policyMapping);
                    inhibitAnyPolicy = ChainRules.DecrementInhibitAnyPolicy(path, index, inhibitAnyPolicy);
                    explicitPolicy = ChainRules.ReadExplicitPolicy(path, index, explicitPolicy);
                    policyMapping = ChainRules.ReadPolicyMapping(path, index, policyMapping);
                    inhibitAnyPolicy = ChainRules.ReadInhibitAnyPolicy(path, index, inhibitAnyPolicy);
                    ChainRules.CheckBasicConstraints(path, index);
                    maxPathLength = ChainRules.DecrementPathLength(path, index, maxPathLength);
                    maxPathLength = ChainRules.ReadPathLength(path, index, maxPathLength);
                    ChainRules.CheckKeyUsage(path, index);
                    // Critical extensions handled by the steps above are removed from a new list,
                    // so only the rest reach the checkers. An element with no critical extensions
                    // gets an empty list instead of null.
                    ICollectionEx extensions = cert.GetCriticalExtensionOids();
                    if (extensions != null)
                    {
                        extensions = new OidList(extensions);
                        extensions.Remove(OidCatalog.KeyUsage.GetIdentifier());
                        extensions.Remove(OidCatalog.CertificatePolicies.GetIdentifier());
                        extensions.Remove(OidCatalog.PolicyMappings.GetIdentifier());
                        extensions.Remove(OidCatalog.InhibitAnyPolicy.GetIdentifier());
                        extensions.Remove(OidCatalog.IssuingDistributionPoint.GetIdentifier());
                        extensions.Remove(OidCatalog.DeltaCrlIndicator.GetIdentifier());
                        extensions.Remove(OidCatalog.PolicyConstraints.GetIdentifier());
                        extensions.Remove(OidCatalog.BasicConstraints.GetIdentifier());
                        extensions.Remove(OidCatalog.SubjectAltName.GetIdentifier());
                        extensions.Remove(OidCatalog.NameConstraints.GetIdentifier());
                    }
                    else
                    {
                        extensions = new OidList();
                    }
                    ChainRules.CheckExtensions(path, index, extensions, checkers);
                    // This element becomes the issuer of the next one. Its key comes from
                    // Clock.GetNextKey at this index.
                    sign = cert;
                    workingIssuer = sign.GetSubject();
                    try
                    {
                        workingKey = Clock.GetNextKey(path.CopyItems(), index);
                    }
                    catch (IndexedItemException ex)
                    {
                        throw new IndexedItemException(StringTable.Get(-1703392556), ex, path, index);
                    }
                    Clock.GetKeyAlgorithm(workingKey);
                }
            }
        }

        explicitPolicy = ChainRules.FinishExplicitPolicy(explicitPolicy, cert);
        explicitPolicy = ChainRules.ReadFinalExplicitPolicy(path, index + 1, explicitPolicy);
        // After the loop, index is -1 and cert is the target, so index + 1 addresses it.
        // ExtendedKeyUsage is also removed for the target only.
        ICollectionEx criticalExtensions = cert.GetCriticalExtensionOids();
        if (criticalExtensions != null)
        {
            criticalExtensions = new OidList(criticalExtensions);
            criticalExtensions.Remove(OidCatalog.KeyUsage.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.CertificatePolicies.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.PolicyMappings.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.InhibitAnyPolicy.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.IssuingDistributionPoint.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.DeltaCrlIndicator.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.PolicyConstraints.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.BasicConstraints.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.SubjectAltName.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.NameConstraints.GetIdentifier());
            criticalExtensions.Remove(OidCatalog.ExtendedKeyUsage.GetIdentifier());
        }
        else
        {
            criticalExtensions = new OidList();
        }
        ChainRules.CheckFinalExtensions(path, index + 1, checkers, criticalExtensions);
        ValidationState intersection = ChainRules.BuildPolicyTree(path, options, initialPolicies, index + 1, policyNodes, validPolicyTree, acceptablePolicies);
        // The chain passes if explicitPolicy is still above 0 or the policy tree after
        // intersection with the initial policies is not null. Otherwise the failure carries index
        // -1.
        if (explicitPolicy > 0 || intersection != null)
        {
            return new ResponseContext(trust, intersection, cert.GetPublicKey());
        }
        throw new IndexedItemException(StringTable.Get(-1703392635), null, path, index);
    }

    /// <summary>
    /// Turns CryptoException2 into a plain Exception whose inner exception is the original. Callers
    /// rewrap that Exception as IndexedItemException, keeping its message and inner exception.
    /// </summary>
    internal static void ValidateElement(ChainElement element)
    {
        try
        {
            ElementChecker.Check(element.GetStructure().GetBody());
        }
        catch (CryptoException2 ex)
        {
            throw new Exception(StringTable.Get(-1703392579), ex);
        }
    }
}

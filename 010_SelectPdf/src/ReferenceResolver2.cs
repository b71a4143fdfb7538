public sealed partial class ReferenceResolver2
    {
        /// <summary>
        /// Consulted by IsAcceptedFontName when the mode is at or above Baseline. Below it, one
        /// fixed name from StringTable is used instead.
        /// </summary>
        private static readonly System.Collections.Generic.ICollection<string> acceptedFontNames;
        private Context context;
        private AttributeList root;
        protected internal Annotation2 NodeFactory;
        
        private AttributeNames2 mode;
        private bool throwOnError;
        /// <summary>
        /// AttachChildren and RemoveEmptyAncestors never detach a list whose object is held here,
        /// and Reset releases the cache.
        /// </summary>
        private DependencyCache visited;
        private System.Collections.Generic.ICollection<AttributeSet> pendingAttributes;
        private System.Collections.Generic.IDictionary<string, PropertyHolder> entries;
        /// <summary>
        /// Set by CheckDefaultFont during construction or by SetDefaultTarget. It stays null when
        /// the first child resolves to the expected font.
        /// </summary>
        private PropertyHolder defaultTarget;
        
        public ReferenceResolver2(Context context,AttributeNames2 mode)
        {
        // The context is checked before any other field is set, so an invalid one throws
        // CryptoException4 at once.
        this.context=context;if(!context.IsValid()){throw new CryptoException4(StringTable.Get(-1702936323));}
        visited=new DependencyCache();
        pendingAttributes=new ItemList2<AttributeSet>();
        entries=new System.Collections.Generic.Dictionary<string,PropertyHolder>();
        this.mode=mode;
        throwOnError=true;
        // CheckDefaultFont resolves through ResolveWithRetry, which reads mode and context, so it
        // must run after both are assigned.
        if(IsAboveThreshold()){PrepareFontNames();CheckDefaultFont();}}
        
        public ReferenceResolver2 SetThrowOnError(bool value)
        {throwOnError=value;return this;}
        public AttributeNames2 GetMode()
        {return mode;}
        public Annotation2 GetBuilder()
        {if(NodeFactory==null){NodeFactory=new Annotation2(context);}return NodeFactory;}
        public DependencyCache GetVisited()
        {return visited;}
        public PropertyHolder GetDefaultTarget()
        {return defaultTarget;}
        public ReferenceResolver2 SetDefaultTarget(PropertyHolder target)
        {
        defaultTarget=target;return this;
        }
        
        public IMetadata Resolve(string name)
        {
        return CreateEntry(name,null);}
        
        public IMetadata CreateEntry(string name,PropertyHolder holder)
        {
        // Below Baseline the holder is ignored.
        if(!IsAboveThreshold()){return new BasicFontSelector(name,GetHost());}
        return new FontSelector(name,holder,GetHost());
        }
        
        public bool HasEntry(string name,PropertyHolder holder)
        {
        return ResolveWithRetry(name,holder)!=null;}
        
        public IMetadata ResolveWithRetry(string name,PropertyHolder holder)
        {
        IMetadata entry=CreateEntry(name,holder);
        entry.TryUseFontResource();
        int attempts=0;
        int maxAttempts=100;
        // The first TryUseFontResource result is not checked; only this loop decides. Each pass
        // counts one attempt, so the 101st pass logs a warning and returns null after at most 100
        // retries. A retry that fails returns null at once.
        while(entry.NeedsEmbedding())
        {
        if((attempts+=1)>maxAttempts)
        {
            LogFactory.GetLogger(typeof(ReferenceResolver2)).Warn(FormatRetryMessage(name,holder));
            
            return null;
        }
        if(!entry.TryUseFontResource())
        {
            return null;
        }
        }
        return entry;
        }
        
        public Annotation2 BuildFromTask(ElementScope scope)
        {
        AttributeList parent=null;
        AttributeSet attributes=scope.GetObject();
        NumberValue number=(NumberValue)attributes.Get(AttributeKey.StructParent);
        if(number!=null)
        {
        ResolvedNode node=context.GetRootNode().FindByReference(attributes.GetString(AttributeKey.Type),number.IntValue());
        if(node!=null)
        {
            AttributeList list=(AttributeList)node.Parent();
            list.RemoveChild(node);
            parent=list;
        }
        }
        // StructParent is removed and the object marked dirty whether or not a node was found, so
        // a second call finds no number and returns null.
        attributes.Remove(AttributeKey.StructParent);
        attributes.MarkDirty();
        if(parent!=null)
        {
        return new Annotation2(context).WithNode(parent);
        }
        return null;
    }
    public Annotation2 BuildFromIndex(Section section, int index)
    {
        // Locates the node by the section object and an index instead of StructParent, and leaves
        // the section's attributes untouched.
        ContextNode node = this.context.GetRootNode().FindAt(section.GetObject(), index);
        if (node != null)
        {
            AttributeList parent = (AttributeList)node.Parent();
            parent.RemoveChild(node);
            return new Annotation2(this.context).WithNode(parent);
        }
        return null;
    }
    public ReferenceResolver2 AttachAll(Section section)
    {
        System.Collections.Generic.ICollection<ContextNode> nodes=context.GetRootNode().FindAll(section);
        if(nodes!=null)
        {
        // Iterates a copy because RemoveEmptyAncestors edits the tree during the loop. Each found
        // node is removed and its emptied ancestors pruned.
        foreach(ContextNode node in new System.Collections.Generic.List<ContextNode>(nodes))
        {
        RemoveEmptyAncestors(node,
        node.Parent());
        }
        }
        
        return this;}
        
        public ReferenceResolver2 AttachOne(Section section)
        {
        System.Collections.Generic.ICollection<ContextNode> nodes=context.GetRootNode().FindAll(section);
        if(nodes!=null)
        {
        
        
        foreach(ContextNode node in nodes)
        {
        // Each parent is detached by AttachChildren only if nothing but this section's or detached
        // documents remain under it.
        AttributeList parent=(AttributeList)node.Parent();AttachChildren(parent,
        section
        );
        }
        }
        
        return this;}
        
        public void EnsureRoot()
        {
        // Missing entries are only logged while the root is built, and the previous setting is
        // restored at the end.
        bool previous=throwOnError;
        throwOnError=false;
        System.Collections.Generic.IList<INode2> children=context.GetRootNode().Children();
        IMetadata entry=null;
        if(children.Count>0)
        {
        AttributeList first=(AttributeList)children[0];
        entry=ResolveWithRetry(first.Owner().GetKey(),first.GetHolder());}
        // The sole child stays root only if it resolves to a symbolic font with an accepted name.
        // Otherwise RootLink is dropped and LinkBinder builds a root over all children.
        if(children.Count==1&&entry!=null&&entry.IsSymbolicFont()&&IsAcceptedFontName(entry.GetResourceName()))
        {
        root=(AttributeList)children[0];
        }else
        {
        
        context.GetRootNode().GetObject().Remove(AttributeKey.RootLink);
        root=new LinkBinder(this,root,context).Attach(children);
        }
        throwOnError=previous;}
        
        public void Reset()
        {
        visited.ReleaseAll();
        FlushPending();
        }
        
        public AttributeList GetRootOf(Annotation2 annotation)
        {
        return annotation.GetNode();}
        
        public Annotation2 WrapNode(AttributeList node)
        {
        return
        new Annotation2(node,this
        .context);}
        
        internal AttributeList GetOrCreateRoot()
        {if(root==null){EnsureRoot();}
        return root;}
        
        internal Context GetHost()
        {return context;}
        
        internal void ApplyDirective(FluentBuilderBase builder,PropertyHolder fallback)
        {
        PropertyHolder layout=builder.GetLabelLayout();
        if(layout==null)
        {
        layout=fallback;
        }
        CheckEntry(builder.GetLabel(),layout);
        }
        
        internal void CheckEntry(string name,PropertyHolder holder)
        {if(!HasEntry(name,holder)){string message=FormatMissingMessage(name,holder);
        
        // With throwOnError false the same message is logged as an error instead.
        if(throwOnError){
        throw new CryptoException4(message);}
        
        LogFactory.GetLogger(typeof(ReferenceResolver2)).Error(message);}
        }
        
        internal bool IsAboveThreshold()
        {return AttributeNames2.Baseline.CompareTo(mode)<=0;}
        
        internal void AttachChildren(AttributeList node,Section section)
        {if(node.IsPinned()||visited.Contains(node.GetObject())!=null||node.Parent() is KeyFactory2){return;}
        bool removable=true;
        // A list is removable only when no child is an AttributeList and every ContextNode child
        // belongs to a detached document or to the section's object. Other child kinds do not
        // block removal, and a null section accepts only detached documents.
        foreach(INode2 child in node.Children())
        {if(child is ContextNode){AttributeSet document=((ContextNode)child).GetDocument();
        if(document.IsDetached()||section!=null&&document.Equals(section.GetObject()))
        {continue;}removable=false;break;}if(child is AttributeList)
        {removable=false;break;}}
        
        // The parent is then checked the same way, so removal climbs until a list is kept.
        if(removable){INode2 parent=node.Parent();node.Detach();if(parent is AttributeList){AttachChildren((AttributeList)parent,section);}}
        }
        
        private bool IsAcceptedFontName(string resourceName)
        {if(IsAboveThreshold()){return acceptedFontNames.Contains(resourceName);}return StringTable.Get(-1702921867).Equals(resourceName);}
        
        private void CheckDefaultFont()
        {System.Collections.Generic.IList<INode2> children=context.GetRootNode().Children();if(children.Count>0){AttributeList first=(AttributeList)children[0];IMetadata entry=ResolveWithRetry(first.Owner().GetKey(),first.GetHolder());
        if(entry==null||
        !entry.IsSymbolicFont()){ILogWriter logger=LogFactory.GetLogger(typeof(ReferenceResolver2));string holderName;if(first.GetHolder()!=null){holderName=first.GetHolder().GetName();}else{holderName=StringChecks.GetNullText();}logger.Error(string.Format(StringTable.Get(-1702940624),first.Owner().GetKey(),holderName));}if(entry==null||!StringTable.Get(-1702940007).Equals(entry.GetFont().GetName())){
        defaultTarget=CreateTarget(StringTable.Get(-1702940077));return;}}else{defaultTarget=CreateTarget(StringTable.Get(-1702940077));}}
        
        private string FormatMissingMessage(string name,PropertyHolder holder)
        {return FormatMessage(name,holder,StringTable.Get(-1702938698),StringTable.Get(-1702938759));}
        
        private string FormatRetryMessage(string name,PropertyHolder holder)
        {return FormatMessage(name,holder,StringTable.Get(-1702938829),StringTable.Get(-1702938988));}
        
        private void FlushPending()
        {
        // Works on a copy, so the pending set itself is unchanged. Items already in the root
        // entries are dropped, the rest appended, and the root is marked modified only if
        // something was appended.
        if(pendingAttributes.Count>0){int i;NodeList list;System.Collections.Generic.ICollection<AttributeSet> remaining;KeyFactory2 rootNode=GetHost().GetRootNode();
        list=rootNode.GetEntries();remaining=new ItemList2<AttributeSet>(pendingAttributes);
        for(i=0;i<list.GetCount();i++){remaining.Remove(list.GetAt(i));}
        foreach(AttributeSet attributes in remaining)
        {
        list.Add(attributes);}
        if(!Extensions.IsEmpty2(remaining)){rootNode.MarkModified();}}
        }
        
        private void RemoveEmptyAncestors(INode2 child,INode2 parent)
        {if(parent is AttributeList){AttributeList list=(AttributeList)parent;if(!list.IsPinned()){list.RemoveChild(child);AttributeSet attributes=list.GetObject();
        // A parent left unvisited, childless and not directly under KeyFactory2 is removed from
        // its own parent first, and then its reference is registered.
        if(visited.Contains(attributes)==null&&parent.Children().Count==0&&!(list.Parent() is KeyFactory2))
        {
        RemoveEmptyAncestors(list,parent.Parent());OrderedEntry reference=attributes.GetReference();if(
        reference!=null){reference.Register();}}}else if(child is ContextNode){throw new CryptoException4(StringTable.Get(-1702939108));}}}
        
        /// <summary>
        /// Without a holder, only the name fills plainFormat. Otherwise the description is the
        /// holder's name followed by its reference's primary and secondary order, for example 12
        /// and 0, and detailedFormat receives the name and this description.
        /// </summary>
        private string FormatMessage(string name,PropertyHolder holder,string plainFormat,string detailedFormat)
        {if(holder==null){return string.Format(plainFormat,name);}string description=holder.GetName();OrderedEntry reference=holder.GetObject().GetReference();if(reference!=null){description=description+StringTable.Get(-1703403943)+DataHelper.Int32ToString(reference.GetPrimaryOrder())+StringTable.Get(-1703176974)+DataHelper.Int32ToString(reference.GetSecondaryOrder())+StringTable.Get(-1702939196);}return string.Format(detailedFormat,name,description);}
    }

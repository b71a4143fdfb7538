/// <summary>
/// Pairs a RecordBase with an ObjectUri locator that is created lazily and kept until its path has
/// to change. The locator's path is read back as the locator name, and SetLocatorFromSource fills
/// that name from Document2.GenerateUniqueId only when no name exists yet.
/// </summary>
internal sealed class DocumentContext
{ private RecordBase document;
    private ObjectUri locator;
    public DocumentContext(RecordBase mn) {      SetDocument(mn); }
    public RecordBase GetDocument() {      return this.document; }
    public void SetDocument(RecordBase v)
    { if(this.document != v)
        { this.document = v;
        }
    }
    /// <summary>
    /// Creates the locator on the first call and returns that same instance on later calls, until
    /// SetLocatorName replaces it.
    /// </summary>
    protected internal ObjectUri GetOrCreateLocator()
    { if(this.locator == null)
        { if(this.GetLocatorName() != null)
            { this.locator = new ObjectUri(this.GetLocatorName());
            }
            else
            { this.locator = new ObjectUri();
            }
        }
        return this.locator;
    }
    protected internal string GetLocatorName()
    { if(this.locator != null)
        { return this.locator.GetPath();
        }
        return null;
    }
    protected internal void SetLocatorName(string mn)
    { if((this.locator == null) || (this.locator.GetPath() != mn))
        { this.locator = new ObjectUri(mn);
        }
    }
    internal void SetLocatorFromSource(Document2 df)
    { if(GetLocatorName() == null)
        { SetLocatorName(df.GenerateUniqueId());
        }
    }
}

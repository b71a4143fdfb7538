/*
 * Wraps a settable list of field definitions; the list starts null.
 */
using System.Collections.Generic;

#nullable disable
internal sealed class FieldCollection
{
  private List<FieldDefinition> fields;

  public List<FieldDefinition> Fields
  {
    get => this.fields;
    set => this.fields = value;
  }
}

/*
 * Generic tree-node contract where T is the node type itself, so Parent and Children are typed as
 * T. Children is read-only to callers and changes only through the listed methods.
 */
using System.Collections.Generic;

namespace BmsExportModels.Tree;

public interface ITreeItem<T> where T : ITreeItem<T>
{
    T Parent { get; }
    IReadOnlyCollection<T> Children { get; }

    void AddChild(T child);
    void RemoveChild(T child);
    void InsertChild(int index, T child);
    void ReplaceChildAtIndex(int index, T child);
    void ClearChildren();
}

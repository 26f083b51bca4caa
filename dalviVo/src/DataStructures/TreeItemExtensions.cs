/*
 * Extension methods for any ITreeItem<T> tree that walk Parent links up to the root and Children
 * links down, either depth-first or breadth-first. The upward helpers loop until Parent is null,
 * so every parent chain must end in a node with no parent. The traversals are lazy iterators that
 * read Children only as the caller enumerates. The sibling checks compare a node, through Equals,
 * with the first or last child of its parent.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace dalviVo.DataStructures
{
    public static class TreeItemExtensions
    {
        public static T Root<T>(this T node) where T: ITreeItem<T>
        {
            var parNode = node;

            while (parNode.Parent != null)
                parNode = parNode.Parent;

            return parNode;
        }

        public static bool IsRoot<T>(this T node) where T: ITreeItem<T>
        {
            return (node.Parent == null);
        }

        /// <summary>
        /// The search starts with the node itself, because TraverseUpToRoot yields it first.
        /// IsAssignableFrom also matches subclasses and implementers of desidedType. Returns
        /// default(T) when nothing on the path matches.
        /// </summary>
        public static T GetFirstParentOfType<T>(this T node, Type desidedType) where T : ITreeItem<T>
        {
            return node.TraverseUpToRoot().FirstOrDefault(x => desidedType.IsAssignableFrom(x.GetType()));
        }

        public static IEnumerable<T> TraverseUpToRoot<T>(this T node) where T : ITreeItem<T>
        {
            var parNode = node;
            // A null start yields nothing, and the root is the last item yielded.
            while (parNode != null)
            {
                yield return parNode;
                parNode = parNode.Parent;
            }
        }

        public static IEnumerable<T> TraverseDepth<T>(this T node) where T : ITreeItem<T>
        {
            var stack = new Stack<T>();
            stack.Push(node);

            while (stack.Count() > 0)
            {
                var subNode = stack.Pop();
                yield return subNode;

                // Children are pushed in reverse so the first child is popped next, giving a
                // left-to-right pre-order: children A, B, C are pushed as C, B, A, so A comes out
                // first.
                foreach (var cnode in subNode.Children.Reverse())
                {
                    stack.Push(cnode);
                }
            }
        }

        public static IEnumerable<T> TraverseBreadth<T>(this T node) where T : ITreeItem<T>
        {
            var queue = new Queue<T>();
            queue.Enqueue(node);

            while (queue.Count() > 0)
            {
                var subNode = queue.Dequeue();
                yield return subNode;

                foreach (var cnode in subNode.Children)
                {
                    queue.Enqueue(cnode);
                }
            }
        }

        /// <summary>
        /// Counts ancestors: a root is level 0, its child is 1 and a grandchild is 2.
        /// </summary>
        public static int GetLevel<T>(this T node) where T : ITreeItem<T>
        {
            var level = 0;
            var parNode = node.Parent;

            while (parNode != null)
            {
                level++;
                parNode = parNode.Parent;
            }

            return level;
        }

        public static bool IsFirstSibling<T>(this T node) where T : ITreeItem<T>
        {
            // A null node or a root has no siblings to compare, so both give false. IsLastSibling
            // below follows the same steps with the last child.
            if (node != null && node.Parent != null)
            {
                T rNode;

                rNode = node.Parent;

                //get parent node children
                rNode = rNode.Children.FirstOrDefault();

                if (rNode == null)
                {
                    return false;
                }

                return rNode.Equals(node); // node is first node
            }

            return false;
        }

        public static bool IsLastSibling<T>(this T node) where T : ITreeItem<T>
        {
            if (node != null && node.Parent != null)
            {
                T rNode;

                rNode = node.Parent;

                //get parent node children
                rNode = rNode.Children.LastOrDefault();

                if (rNode == null)
                {
                    return false;
                }

                return rNode.Equals(node); // node is last node
            }

            return false;
        }
    }
}

namespace EvnoTec.ZaldeLix.Publishing
{
    /// <summary>
    /// The native navigation-tree node's flag setters, which the node wrapper calls; the flags are
    /// the node's bytes that Module1 writes.
    /// </summary>
    internal static unsafe class UnmanagedDwf3dNavigationTreeNode
    {
        internal static void AcMg3dDwfNavigationTreeNode_SetIsBlock(ZcMg3dDwfNavigationTreeNode* node, bool value)
        {
            Module1.SetNavigationNodeBlock(node, value);
        }

        internal static void AcMg3dDwfNavigationTreeNode_SetIsGroup(ZcMg3dDwfNavigationTreeNode* node, bool value)
        {
            Module1.SetNavigationNodeGroup(node, value);
        }
    }
}

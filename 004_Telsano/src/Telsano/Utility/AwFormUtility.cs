/*
 * Static Windows Forms helpers that count, collect, activate and close forms owned by another form
 * or held as MDI children of a container. Forms are matched by exact Name, and optionally also by
 * Tag compared with Object.Equals. Each collecting method first counts matches to size the result
 * array, then walks the same collection again to fill it. It returns null rather than an empty
 * array when nothing matches. The close helpers report whether the collection is empty after every
 * form was asked to close.
 */
using System;
using System.Web;
using System.Web.Mail;
using System.Windows.Forms;

namespace Telsano.Utility
{
  #region AwFormUtility

	public class AwFormUtility
	{
    #region Private Constructor
		/// <summary>
		/// Private so the class is used only through its static members.
		/// </summary>
		private AwFormUtility()
		{
			//empty
		}
    #endregion

    #region ActivateWithStateNormal
		/// <summary>
		/// Activation comes first, then a minimized form is restored; a maximized form keeps its
		/// maximized state.
		/// </summary>
		public static void ActivateWithStateNormal( Form target )
    {
      target.Activate();

      if( target.WindowState == FormWindowState.Minimized )
      {
        target.WindowState = FormWindowState.Normal;
      }
    }
    #endregion


    #region GetTargetOwnedFormsCount

    public static int GetTargetOwnedFormsCount( Form owner, string targetName )
    {
      int count = 0;

      foreach( Form form in owner.OwnedForms )
      {
        // The string comparison is exact and case-sensitive, so main and Main count as different
        // names.
        if( form.Name == targetName )
        {
          count++;
        }
      }

      return count;
    }

    #endregion

    #region GetTargetOwnedFormsCount

    public static int GetTargetOwnedFormsCount( Form owner, string targetName, object targetTag )
    {
      int count = 0;

      foreach( Form form in owner.OwnedForms )
      {
        // Object.Equals lets a null targetTag match forms whose Tag is null, and compares boxed
        // values by value, so a Tag of boxed 5 matches a targetTag of 5.
        if( form.Name == targetName && System.Object.Equals( form.Tag, targetTag ) )
        {
          count++;
        }
      }

      return count;
    }

    #endregion


    #region GetTargetOwnedForms

    public static Form[] GetTargetOwnedForms( Form owner, string targetName )
    {
      Form[] forms = null;
      // Counting first sizes the array exactly: with three owned forms of which two match, the
      // array has length 2 and index ends at 2.
      int count = GetTargetOwnedFormsCount( owner, targetName );

      if( 0 < count )
      {
        forms = new Form[count];
      }
      else
      {
        // No match gives null, not an empty array, so callers must check for null before
        // iterating.
        return null;
      }

      int index = 0;

      foreach( Form form in owner.OwnedForms )
      {
        // This test must stay identical to the one in the count overload, or the array size and
        // the number of filled slots would disagree.
        if( form.Name == targetName )
        {
          forms[index] = form;

          index++;
        }
      }

      return forms;
    }

    #endregion

    #region GetTargetOwnedForms

    public static Form[] GetTargetOwnedForms( Form owner, string targetName, object targetTag )
    {
      Form[] forms = null;
      int count = GetTargetOwnedFormsCount( owner, targetName, targetTag );

      if( 0 < count )
      {
        forms = new Form[count];
      }
      else
      {
        return null;
      }

      int index = 0;

      foreach( Form form in owner.OwnedForms )
      {
        // The name and Tag test mirrors the three-argument count overload for the same reason.
        if( form.Name == targetName && System.Object.Equals( form.Tag, targetTag ) )
        {
          forms[index] = form;

          index++;
        }
      }

      return forms;
    }

    #endregion

    #region CloseOwnedForms

    public static bool CloseOwnedForms( Form owner )
    {
      bool ret = false;

      //OwnedForms配列の要素を削除しながらなので、for構文は使わない。
      foreach( Form form in owner.OwnedForms )
      {
        form.Close();
      }

      // A form whose closing is cancelled stays owned, so true means every owned form actually
      // closed; an owner with no owned forms also returns true.
      if( 0 == owner.OwnedForms.Length )
      {
        ret = true;
      }

      return ret;

    }
    #endregion


    #region GetTargetMdiChildren

    public static int GetTargetMdiChildrenCount( Form mdiContainer, string targetName )
    {
      int count = 0;

      foreach( Form form in mdiContainer.MdiChildren )
      {
        if( form.Name == targetName )
        {
          count++;
        }
      }

      return count;
    }

    #endregion

    #region GetTargetMdiChildrenCount

    public static int GetTargetMdiChildrenCount( Form mdiContainer, string targetName, object targetTag )
    {
      int count = 0;

      foreach( Form form in mdiContainer.MdiChildren )
      {
        if( form.Name == targetName && System.Object.Equals( form.Tag, targetTag ) )
        {
          count++;
        }
      }

      return count;
    }

    #endregion

    #region GetTargetMdiChildren

    public static Form[] GetTargetMdiChildren( Form mdiContainer, string targetName )
    {
      Form[] forms = null;
      // This uses the same count-then-fill scheme as GetTargetOwnedForms, applied to the
      // container's MDI children.
      int count = GetTargetMdiChildrenCount( mdiContainer, targetName );

      if( 0 < count )
      {
        forms = new Form[count];
      }
      else
      {
        return null;
      }

      int index = 0;

      foreach( Form form in mdiContainer.MdiChildren )
      {
        if( form.Name == targetName )
        {
          forms[index] = form;

          index++;
        }
      }

      return forms;
    }

    #endregion

    #region GetTargetMdiChildren

    public static Form[] GetTargetMdiChildren( Form mdiContainer, string targetName, object targetTag )
    {
      Form[] forms = null;
      int count = GetTargetMdiChildrenCount( mdiContainer, targetName, targetTag );

      if( 0 < count )
      {
        forms = new Form[count];
      }
      else
      {
        return null;
      }

      int index = 0;

      foreach( Form form in mdiContainer.MdiChildren )
      {
        if( form.Name == targetName && System.Object.Equals( form.Tag, targetTag ) )
        {
          forms[index] = form;

          index++;
        }
      }

      return forms;
    }

    #endregion

    #region CloseMdiChildren

    public static bool CloseMdiChildren( Form mdiContainer )
    {
      bool ret = false;

      //MdiChildren配列の要素を削除しながらなので、for構文は使わない。
      foreach( Form form in mdiContainer.MdiChildren )
      {
        form.Close();
      }

      // True only when no MDI child remains after the close attempts, including when there were
      // none to begin with.
      if( 0 == mdiContainer.MdiChildren.Length )
      {
        ret = true;
      }

      return ret;
    }
    #endregion


  }

  #endregion
  
}

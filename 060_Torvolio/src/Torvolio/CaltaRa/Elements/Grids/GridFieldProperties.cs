/*
 * Dialog data for a grid field that declares no fields of its own, so copying transfers nothing
 * beyond the type checks. The only constructor is private. New instances therefore come from
 * Clone, which passes this to the copy constructor, and that constructor calls CopyValuesTo on the
 * source.
 */
using System;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;


namespace Torvolio.CaltaRa.Elements.Grids
{
  #region  Grid Field ArrayData ...

  internal class GridFieldProperties : CyDialogData, ICyDialogPageProvider
  {

    #region Construction ...
	
    private GridFieldProperties( GridFieldProperties source ) 
    {
      source.CopyValuesTo( this );  // Copy ctor..
    }

    #endregion

    #region Dialog Data ...

    public override void CopyValuesTo( CyDialogData destination ) 
    {
      if( destination == null )  
        throw new BaseArgumentNullException( "destination" );
	    
      // Copying onto itself returns before the type check and the helper.
      if( destination == this ) 
        return;

      GridFieldProperties destProp = destination as GridFieldProperties;
      if( destProp == null )  
        throw new BaseArgumentException( "Parameter has not type 'GridFieldProperties'.", "destination" );

      CopyValuesGridFieldPropertiesTo( destProp );
    }

    #endregion

    #region IClonable, Current Object Cloning ...
       
    public override object Clone() { return new GridFieldProperties( this ); }


    #endregion
    #region Hooking up settings to dialog
    public bool AddDialogPages( CyDialogPageArgs args )
    {
      // Adds no pages yet reports success to the caller.
      return true;
    }
    #endregion

    #region Helpers

    private void CopyValuesGridFieldPropertiesTo( GridFieldProperties destination) {}

    #endregion

  }

  #endregion
}

/*
 * Moves tutorial parameter values between the number array ADRAW.tutor_thetal and the text fields
 * Value1 and Value2 of the drawing elements in ADRAW.qq. ADRAW.Parameter_Indices[group, element,
 * slot] maps each element's two slots to a 1-based parameter index, where zero or less means the
 * slot has no parameter. Lab_setvalues formats numbers into text, and Send_params parses the text
 * back. Textab_setfocus puts the cursor in TextA or TextB, whichever is tied to the active panel
 * index.
 */
using System;
using Microsoft.VisualBasic;

namespace Zenrara;

internal static class TUTOR1
{

    private static string LabFormat(double d)
	{
		return GRAPHOUT.LFormat(d, "#.###", 9999.0, "#.##e0", 0.0001, "#.##e0");
	}

	public static void Lab_setvalues(int it)
	{
		var ParameterIndex = ADRAW.Parameter_Indices[ADRAW.gCurrentGroup, it, 1];
		if (ParameterIndex > 0)
		{
			// An index above ntheta+nconst leaves Value1 as it was rather than clearing it.
			if (ParameterIndex <= ADRAW.glscal_ntheta + ADRAW.glscal_nconst)
			{
				ADRAW.qq[it].Value1 = LabFormat(ADRAW.tutor_thetal[ParameterIndex]);
			}
		}
		else
		{
			ADRAW.qq[it].Value1 = "";
		}

		ParameterIndex = ADRAW.Parameter_Indices[ADRAW.gCurrentGroup, it, 2];
		if (ParameterIndex > 0)
		{
			if (ParameterIndex <= ADRAW.glscal_ntheta + ADRAW.glscal_nconst)
			{
				ADRAW.qq[it].Value2 = LabFormat(ADRAW.tutor_thetal[ParameterIndex]);
			}
		}
		else
		{
			ADRAW.qq[it].Value2 = "";

			// Tutorial seems to sometimes throw an exception
			// when trying to load existing graphs.  This
			// initializes the variable to 0 and seems to
			// help.  A root cause has not been found at this
			// time, so this kludge is being made permanent.
			if (ADRAW.default_allow_means)
			{
				// Only ellipse and rectangle elements get "0". Every other type keeps the empty
				// string.
				if (ADRAW.qq[it].o_type == Pd.PDElementType.o_type_ellipse || ADRAW.qq[it].o_type == Pd.PDElementType.o_type_rect)
				{
					ADRAW.qq[it].Value2 = "0";
				}
			}
		}
	}

    public static bool Send_params()
	{
		// The array is 1-based, so index 0 is unused. Each value starts as the current value, so
		// constants and unmapped parameters pass through unchanged.
		var ThetaCandidate = new double[ADRAW.glscal_ntheta + ADRAW.glscal_nconst + 1];

		var LoopTo = ADRAW.glscal_ntheta + ADRAW.glscal_nconst;
		for (var i = 1; i <= LoopTo; i++)
		{
			ThetaCandidate[i] = ADRAW.tutor_thetal[i];
		}

		var loopTo1 = ADRAW.NObjects;
		for (var i = 1; i <= loopTo1; i++)
		{
			var ParameterIndex = ADRAW.Parameter_Indices[ADRAW.gCurrentGroup, i, 1];
			if (ParameterIndex > 0)
            {
                // Only free parameters (index 1..ntheta) are read back. Constants at
                // ntheta+1..ntheta+nconst are skipped. Blank text fails the whole send.
                if (ParameterIndex <= ADRAW.glscal_ntheta)
                {
                    if (!string.IsNullOrWhiteSpace(ADRAW.qq[i].Value1))
                    {
                        try
                        {
						    ThetaCandidate[ADRAW.Parameter_Indices[ADRAW.gCurrentGroup, i, 1]] = Convert.ToDouble(Strings.Format(ADRAW.qq[i].Value1, ""));
                        }
                        catch (Exception)
                        {
                            System.Diagnostics.Trace.WriteLine("value1 cannot be converted in send_params().");
                            return false;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
            }

            ParameterIndex = ADRAW.Parameter_Indices[ADRAW.gCurrentGroup, i, 2];
			if (ParameterIndex > 0)
            {
                if (ParameterIndex <= ADRAW.glscal_ntheta)
                {
                    if (!string.IsNullOrWhiteSpace(ADRAW.qq[i].Value2))
                    {
                        try
                        {
						    ThetaCandidate[ADRAW.Parameter_Indices[ADRAW.gCurrentGroup, i, 2]] = Convert.ToDouble(Strings.Format(ADRAW.qq[i].Value2, ""));
                        }
                        catch (Exception)
                        {
                            System.Diagnostics.Trace.WriteLine("value2 cannot be converted in send_params().");
                            return false;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
            }
		}

		// Reached only when every mapped field was parsed, so TutorNewParam never gets a partial
		// set. Constants are never passed to it.
		var LoopTo2 = ADRAW.glscal_ntheta;
		for (var i = 1; i <= LoopTo2; i++)
		ADRAW.gAE.TutorNewParam(i, ThetaCandidate[i]);

		return true;
	}

	public static void Textab_setfocus()
	{
		if (ADRAW.labpanel_pindex > 0)
		{
			// TextB belongs to labpanel_pindex1 and TextA to labpanel_pindex2. If neither matches,
			// focus is left alone.
			if (ADRAW.labpanel_pindex1 == ADRAW.labpanel_pindex)
			{
				try
				{
					ADRAW.Tutor.TextB.SelectionStart = 0;
					ADRAW.Tutor.TextB.SelectionLength = 500;
                    ADRAW.Tutor.TextB.Focus();
				}
				catch
				{
				}
			}
			else if (ADRAW.labpanel_pindex2 == ADRAW.labpanel_pindex)
			{
				try
				{
					ADRAW.Tutor.TextA.SelectionStart = 0;
					ADRAW.Tutor.TextA.SelectionLength = 500;
                    ADRAW.Tutor.TextA.Focus();
				}
				catch
				{
				}
			}
		}
	}
}

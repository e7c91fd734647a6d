/*
 * Sorts folder and file listings by a chosen column and direction. SortDirsSwitch and
 * SortFilesSwitch take an ArrayList of JFolderData or JFileData and copy it into a typed array.
 * They then dispatch on the column and order constants to one of the private recursive quicksorts,
 * and hand back a newly built ArrayList in sorted order through the ref parameter. Each quicksort
 * partitions around the value of the middle element of its range and recurses on both sides.
 * SortDirsAlpha is a separate bubble sort that orders a DirectoryInfo array by name in place.
 */
using System;
using static ctlFileManager.ctlFileManager;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using System.IO;
using System.Collections;
namespace ctlFileManager
{
    public class JSorts
    {

        /// <summary>
        /// Column codes accepted as intSortColumn by SortDirsSwitch and SortFilesSwitch; a value
        /// outside 0 to 4 matches no case and leaves the order unchanged.
        /// </summary>
        public const int gconstNAME = 0;
        public const int gconstSIZE = 1;
        public const int gconstTYPE = 2;
        public const int gconstDATE = 3;
        public const int gconstATTRIB = 4;
        /// <summary>
        /// Order codes for intSortOrder; the switch methods test only for gconstASCEND, so any
        /// value other than 0 sorts descending.
        /// </summary>
        public const int gconstASCEND = 0;
        public const int gconstDESCEND = 1;


        /// <summary>
        /// Private so that no instance can be created; every member is static and is reached
        /// through the class name.
        /// </summary>
        private JSorts()
        {
            //This is a class that does not need to be instantiated because all procedures are Shared (Static).
        }

        /// <summary>
        /// Orders the array in place by Name using string.Compare with the current culture. Each
        /// pass of the outer loop bubbles the largest remaining name up to index lngCurrentElement,
        /// so the sorted tail grows by one per pass. Equal names are never swapped, so their
        /// relative order is kept. An empty array has upper bound -1, so the loop never runs; a
        /// null array throws.
        /// </summary>
        public static void SortDirsAlpha(ref DirectoryInfo[] dInfo)
        {
            //Modified bubble sort algorithm

            //Start at the end of the DirectoryInfo array and work in reverse order.
            for (int lngCurrentElement = dInfo.GetUpperBound(0); lngCurrentElement >= dInfo.GetLowerBound(0); lngCurrentElement--)
            {
                // Starts one past the lower bound because each step compares the pair at i-1 and
                // i, and stops at lngCurrentElement so the tail settled by earlier passes is
                // skipped. For example, [b, c, a] becomes [b, a, c] on the first pass and [a, b,
                // c] on the second.
                for (int i = dInfo.GetLowerBound(0) + 1; i <= lngCurrentElement; i++)
                {
                    //Compare strings to see which is greater.
                    if (string.Compare(dInfo[i - 1].Name, dInfo[i].Name) > 0)
                    {
                        //Swap the two files.
                        DirectoryInfo dTemp = dInfo[i - 1];
                        // Swaps only when the left name is strictly greater, which is what keeps
                        // equal names in their original order.
                        dInfo[i - 1] = dInfo[i];
                        dInfo[i] = dTemp;
                    }
                }
            }
            return;
        }

        /// <summary>
        /// Sorts a list of JFolderData by column and direction. The elements are copied into an
        /// array and sorted there; al is then pointed at a new ArrayList, so the caller's variable
        /// changes while any other reference to the old list keeps the old order. With fewer than
        /// two elements the method returns early, and al stays the same object.
        /// </summary>
        public static void SortDirsSwitch(ref ArrayList al, int intSortOrder, int intSortColumn)
        {
            //Custom quicksort routine to sort data in a JFolderData object.

            //Copy from ArrayList to JFolderData array.
            JFolderData[] jfd = new JFolderData[al.Count];
            // Every element must be a JFolderData for this copy into the typed array to succeed;
            // the list itself is not reordered by the sort.
            al.CopyTo(jfd);

            //If there is less than 2 elements in array, no need to sort.
            if (al.Count < 2)
                return;

            // An intSortColumn outside 0 to 4 matches no case, so jfd keeps the list's order and
            // the rebuilt list has the same sequence as the original.
            switch (intSortColumn)
            {
                case gconstNAME:
                    //Perform an alphabetical sort.
                    if (intSortOrder == gconstASCEND)
                        SortDirsAlphaAscend(ref jfd, 0, al.Count - 1);
                    else
                        SortDirsAlphaDescend(ref jfd, 0, al.Count - 1);
                    break;
                // Folders are ordered here by name ascending, whatever intSortOrder holds.
                case gconstSIZE:
                    SortDirsAlphaAscend(ref jfd, 0, al.Count - 1);
                    break;
                case gconstTYPE:
                    //Type is always Folder File, so just sort alphabetically.
                    if (intSortOrder == gconstASCEND)
                        SortDirsAlphaAscend(ref jfd, 0, al.Count - 1);
                    else
                        SortDirsAlphaDescend(ref jfd, 0, al.Count - 1);
                    break;
                // Compares DirectoryInfo.LastWriteTime values; folders with equal times may end up
                // in either order.
                case gconstDATE:
                    if (intSortOrder == gconstASCEND)
                        SortDirsDateAscend(ref jfd, 0, al.Count - 1);
                    else
                        SortDirsDateDescend(ref jfd, 0, al.Count - 1);
                    break;
                // Orders by the strFolderAttributes text rather than by attribute flags, so the
                // result follows culture string order of that text.
                case gconstATTRIB:
                    if (intSortOrder == gconstASCEND)
                        SortDirsAttributesAscend(ref jfd, 0, al.Count - 1);
                    else
                        SortDirsAttributesDescend(ref jfd, 0, al.Count - 1);
                    break;
            }
            //Replace ArrayList with sorted data.
            al = new ArrayList();
            // Refills the new list from the sorted array in index order. This runs for every
            // column, including one that matches no case.
            for (int i = 0; i <= jfd.GetUpperBound(0); i++)
            {
                al.Add(jfd[i]);
            }
        }

        /// <summary>
        /// Recursive quicksort of jfd over the inclusive range lngFirstElement to lngLastElement by
        /// dInfo.Name, ascending; both bounds must be valid indexes. Example with names [c, a, b]:
        /// Ref is a, i stops at 0 and j moves to 1, and the swap gives [a, c, b] with i=1 and j=0.
        /// Only the range 1 to 2 then recurses: there Ref is c, and one swap gives [a, b, c].
        /// </summary>
        private static void SortDirsAlphaAscend(ref JFolderData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Taken from http://support.microsoft.com/default.aspx?scid=kb;EN-US;q321875
            //(How To Sort an Array in Visual Basic .NET with the Quicksort Algorithm).

            JFolderData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            // The pivot is the middle element's value, not its position. Reading it once, before
            // any swap, keeps every comparison against the same key even after that element moves.
            // Because the bounds are long, their sum cannot overflow for any array length.
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].dInfo.Name;

            // When this loop ends, j is less than i: everything from lngFirstElement to j is no
            // greater than Ref, and everything from i to lngLastElement is no smaller.
            while ((i <= j))
            {
                // Skips elements already on the correct side, and the i < lngLastElement test
                // stops the scan at the end of the range. An element equal to Ref stops the scan,
                // so equal keys get swapped and their original order is not kept.
                while ((string.Compare(jfd[i].dInfo.Name, Ref) < 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                // Mirror scan from the right; the j > lngFirstElement test keeps j inside the
                // range.
                while ((string.Compare(Ref, jfd[j].dInfo.Name) < 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                // Both scans stopped on elements that belong on the other side, or on a value
                // equal to Ref. Swapping them and stepping past both moves the loop forward, so
                // the same pair is never examined twice.
                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            // Recurses only into parts that hold at least two elements. A part with one element or
            // none is already sorted, which is also what ends the recursion.
            if ((lngFirstElement < j))
            {
                SortDirsAlphaAscend(ref jfd, lngFirstElement, j);
            }

            // The right part starts at i; once i has reached lngLastElement, that part has one
            // element or none and is skipped.
            if ((i < lngLastElement))
            {
                SortDirsAlphaAscend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Same partition scheme with both comparisons reversed: the scans continue while names are
        /// greater than Ref, so larger names end up first.
        /// </summary>
        private static void SortDirsAlphaDescend(ref JFolderData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFolderData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].dInfo.Name;

            while ((i <= j))
            {
                while ((string.Compare(jfd[i].dInfo.Name, Ref) > 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((string.Compare(Ref, jfd[j].dInfo.Name) > 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortDirsAlphaDescend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                // After both recursive calls return, the whole range given to this call is in
                // descending name order.
                SortDirsAlphaDescend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Ascending by dInfo.LastWriteTime. The DateTime operators compare tick values, so earlier
        /// times come first.
        /// </summary>
        private static void SortDirsDateAscend(ref JFolderData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFolderData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            // DateTime is a value type, so Ref holds its own copy of the middle element's time.
            DateTime Ref = jfd[((lngFirstElement + lngLastElement) / 2)].dInfo.LastWriteTime;

            while ((i <= j))
            {
                while ((jfd[i].dInfo.LastWriteTime < Ref) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((jfd[j].dInfo.LastWriteTime > Ref) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortDirsDateAscend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                // Sorts the right part; equal times met by both scans were swapped, so their
                // relative order is not kept.
                SortDirsDateAscend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Descending by LastWriteTime. The left scan passes newer times and the right scan passes
        /// older ones, so the newest entries come first.
        /// </summary>
        private static void SortDirsDateDescend(ref JFolderData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFolderData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            DateTime Ref = jfd[((lngFirstElement + lngLastElement) / 2)].dInfo.LastWriteTime;

            while ((i <= j))
            {
                while ((jfd[i].dInfo.LastWriteTime > Ref) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((jfd[j].dInfo.LastWriteTime < Ref) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortDirsDateDescend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                SortDirsDateDescend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Ascending by the strFolderAttributes string. string.Compare ranks a null string below
        /// any non-null one, so entries with null attribute text sort first.
        /// </summary>
        private static void SortDirsAttributesAscend(ref JFolderData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFolderData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].strFolderAttributes;

            while ((i <= j))
            {
                while ((string.Compare(jfd[i].strFolderAttributes, Ref) < 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((string.Compare(Ref, jfd[j].strFolderAttributes) < 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortDirsAttributesAscend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                // The right part holds attribute strings that are no smaller than Ref.
                SortDirsAttributesAscend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Descending counterpart of the attribute sort; entries with null attribute text end up
        /// last.
        /// </summary>
        private static void SortDirsAttributesDescend(ref JFolderData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFolderData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].strFolderAttributes;

            while ((i <= j))
            {
                while ((string.Compare(jfd[i].strFolderAttributes, Ref) > 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((string.Compare(Ref, jfd[j].strFolderAttributes) > 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortDirsAttributesDescend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                // Last recursive step of the folder sorts; folder data is complete once this
                // returns to SortDirsSwitch.
                SortDirsAttributesDescend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// File counterpart of SortDirsSwitch, with the same copy, early return for fewer than two
        /// elements and replacement of al. Unlike the folder version, every column here has both an
        /// ascending and a descending sort.
        /// </summary>
        public static void SortFilesSwitch(ref ArrayList al, int intSortOrder, int intSortColumn)
        {
            //Custom quicksort routine to sort data in a JFileData object.

            //Copy from ArrayList to JFileData array.
            JFileData[] jfd = new JFileData[al.Count];
            // Every element must be a JFileData for this copy to succeed; the list itself is not
            // reordered.
            al.CopyTo(jfd);

            //If there is less than 2 elements in array, no need to sort.
            if (al.Count < 2)
                return;

            // Each case picks one key: name, length or last write time from fInfo, or the
            // strFileType or strFileAttributes text. Within each case, intSortOrder picks the
            // direction.
            switch (intSortColumn)
            {
                case gconstNAME:
                    //Perform an alphabetical sort.
                    if (intSortOrder == gconstASCEND)
                        SortFilesAlphaAscend(ref jfd, 0, al.Count - 1);
                    else
                        SortFilesAlphaDescend(ref jfd, 0, al.Count - 1);
                    break;
                // Compares fInfo.Length, the file size in bytes held as a long.
                case gconstSIZE:
                    if (intSortOrder == gconstASCEND)
                        SortFilesSizeAscend(ref jfd, 0, al.Count - 1);
                    else
                        SortFilesSizeDescend(ref jfd, 0, al.Count - 1);
                    break;
                // Orders by the strFileType text using the culture-sensitive string.Compare.
                case gconstTYPE:
                    if (intSortOrder == gconstASCEND)
                        SortFilesTypeAscend(ref jfd, 0, al.Count - 1);
                    else
                        SortFilesTypeDescend(ref jfd, 0, al.Count - 1);
                    break;
                case gconstDATE:
                    if (intSortOrder == gconstASCEND)
                        SortFilesDateAscend(ref jfd, 0, al.Count - 1);
                    else
                        SortFilesDateDescend(ref jfd, 0, al.Count - 1);
                    break;
                case gconstATTRIB:
                    if (intSortOrder == gconstASCEND)
                        SortFilesAttributesAscend(ref jfd, 0, al.Count - 1);
                    else
                        SortFilesAttributesDescend(ref jfd, 0, al.Count - 1);
                    break;
            }
            //Replace ArrayList with sorted data.
            al = new ArrayList();
            // Same rebuild as in SortDirsSwitch; for a column code that matches no case, it copies
            // the original order.
            for (int i = 0; i <= jfd.GetUpperBound(0); i++)
            {
                al.Add(jfd[i]);
            }

        }

        /// <summary>
        /// File version of the name quicksort, keyed on fInfo.Name. Bounds are inclusive, and the
        /// array is reordered in place through the ref parameter.
        /// </summary>
        private static void SortFilesAlphaAscend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            ////Taken from http://support.microsoft.com/default.aspx?scid=kb;EN-US;q321875
            ////(How To Sort an Array in Visual Basic .NET with the Quicksort Algorithm).

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            // The midpoint index is rounded down; for bounds 3 and 6, the pivot comes from index
            // 4.
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].fInfo.Name;

            while ((i <= j))
            {
                while ((string.Compare(jfd[i].fInfo.Name, Ref) < 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((string.Compare(Ref, jfd[j].fInfo.Name) < 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesAlphaAscend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                SortFilesAlphaAscend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Descending by fInfo.Name: a name greater than Ref stays on the left, and a smaller one
        /// stays on the right.
        /// </summary>
        private static void SortFilesAlphaDescend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].fInfo.Name;

            while ((i <= j))
            {
                while ((string.Compare(jfd[i].fInfo.Name, Ref) > 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((string.Compare(Ref, jfd[j].fInfo.Name) > 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesAlphaDescend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                SortFilesAlphaDescend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Ascending by strFileAttributes, with the same partition and recursion rules as the name
        /// sort; null text sorts first.
        /// </summary>
        private static void SortFilesAttributesAscend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].strFileAttributes;

            while ((i <= j))
            {
                while ((string.Compare(jfd[i].strFileAttributes, Ref) < 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((string.Compare(Ref, jfd[j].strFileAttributes) < 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesAttributesAscend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                // The right part begins where the left scan ended, so no element is visited by
                // both recursive calls.
                SortFilesAttributesAscend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Descending by strFileAttributes; null text ends up last.
        /// </summary>
        private static void SortFilesAttributesDescend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].strFileAttributes;

            while ((i <= j))
            {
                while ((string.Compare(jfd[i].strFileAttributes, Ref) > 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((string.Compare(Ref, jfd[j].strFileAttributes) > 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesAttributesDescend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                SortFilesAttributesDescend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Ascending by fInfo.LastWriteTime, oldest first.
        /// </summary>
        private static void SortFilesDateAscend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            DateTime Ref = jfd[((lngFirstElement + lngLastElement) / 2)].fInfo.LastWriteTime;

            while ((i <= j))
            {
                while ((jfd[i].fInfo.LastWriteTime < Ref) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((jfd[j].fInfo.LastWriteTime > Ref) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesDateAscend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                // Files with the same write time can swap places, so ties do not keep their input
                // order.
                SortFilesDateAscend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Descending by fInfo.LastWriteTime, newest first.
        /// </summary>
        private static void SortFilesDateDescend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            DateTime Ref = jfd[((lngFirstElement + lngLastElement) / 2)].fInfo.LastWriteTime;

            while ((i <= j))
            {
                while ((jfd[i].fInfo.LastWriteTime > Ref) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((jfd[j].fInfo.LastWriteTime < Ref) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesDateDescend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                SortFilesDateDescend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Ascending by file length using numeric comparison, so a 9-byte file comes before a
        /// 10-byte file, unlike a text comparison of the same digits.
        /// </summary>
        private static void SortFilesSizeAscend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            // Ref holds the middle file's length; a file of that same length stops both scans and
            // may be swapped.
            long Ref = jfd[((lngFirstElement + lngLastElement) / 2)].fInfo.Length;

            while ((i <= j))
            {
                while ((jfd[i].fInfo.Length < Ref) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((jfd[j].fInfo.Length > Ref) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesSizeAscend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                SortFilesSizeAscend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Descending by length, largest file first.
        /// </summary>
        private static void SortFilesSizeDescend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            long Ref = jfd[((lngFirstElement + lngLastElement) / 2)].fInfo.Length;

            while ((i <= j))
            {
                while ((jfd[i].fInfo.Length > Ref) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((jfd[j].fInfo.Length < Ref) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesSizeDescend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                // Sorts the right part, which holds the smaller lengths.
                SortFilesSizeDescend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Ascending by the strFileType text; a null type sorts before any named type.
        /// </summary>
        private static void SortFilesTypeAscend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].strFileType;

            while ((i <= j))
            {
                while ((string.Compare(jfd[i].strFileType, Ref) < 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((string.Compare(Ref, jfd[j].strFileType) < 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesTypeAscend(ref jfd, lngFirstElement, j);
            }

            if ((i < lngLastElement))
            {
                SortFilesTypeAscend(ref jfd, i, lngLastElement);
            }
        }

        /// <summary>
        /// Descending by strFileType; a null type ends up last.
        /// </summary>
        private static void SortFilesTypeDescend(ref JFileData[] jfd, long lngFirstElement, long lngLastElement)
        {
            //Same algorithm as above, so refer to that procedure for documentation.

            JFileData swapped;
            long i = lngFirstElement;
            long j = lngLastElement;
            string Ref = jfd[((lngFirstElement + lngLastElement) / 2)].strFileType;

            while ((i <= j))
            {
                while ((string.Compare(jfd[i].strFileType, Ref) > 0) && (i < lngLastElement))
                {
                    i = i + 1;
                }

                while ((string.Compare(Ref, jfd[j].strFileType) > 0) && (j > lngFirstElement))
                {
                    j = j - 1;
                }

                if ((i <= j))
                {
                    // Swap files
                    swapped = jfd[i];
                    jfd[i] = jfd[j];
                    jfd[j] = swapped;
                    i = i + 1;
                    j = j - 1;
                }
            }

            if ((lngFirstElement < j))
            {
                SortFilesTypeDescend(ref jfd, lngFirstElement, j);
            }

            // Sorts the right part, from i to lngLastElement. After this call, the whole range
            // passed in is in descending type order.
            if ((i < lngLastElement))
            {
                SortFilesTypeDescend(ref jfd, i, lngLastElement);
            }
        }
    }
}

/*
 * Contract for showing the options window over an owner passed as an object.
 */
using System;

namespace GoTiengViet.WPF
{
    public interface IOptionsWindowService
    {
        void Show(Object ownerWindow);
    }

}
